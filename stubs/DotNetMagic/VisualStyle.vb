' Stand-in for the third-party Crownwood DotNetMagic menu library: the visual style names.
Namespace Crownwood.DotNetMagic.Common

    ''' <summary>Look of a menu. The stand-in draws every style with the WinForms professional renderer.</summary>
    Public Enum VisualStyle
        IDE
    End Enum

End Namespace
