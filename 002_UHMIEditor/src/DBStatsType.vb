' Bundles six public Int16 counts as plain fields, with no methods or checks.
Option Explicit On
Option Strict On
Option Infer Off

Public Class DBStatsType
    Public VariableCount As Int16

    Public EventCount As Int16
    Public TrendedCount As Int16
    Public MessageCount As Int16
    Public GroupCount As Int16
    Public TrendBytes As Int16

End Class
