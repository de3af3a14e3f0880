Namespace FendaTo.UHMIControls

    ''' <summary>
    ''' Drive status types of a caption pushbutton column. Each value is the OverviewDriveInfo.FaultType
    ''' the overview editor stores for that model (frmOverviewTags.Save.vb: ".Net Custom" 5, "DCS800" 3,
    ''' ...; "None" 0; "Events" has no case of its own and is stored as 1, the list order of
    ''' DriveType.DriveTypeEnum in frmExportFullGenericCSV.vb).
    ''' </summary>
    Public Enum e_OverviewStatusTypes
        None = 0
        [Event] = 1
        Acs800 = 2
        Dcs800 = 3
        Acs800System = 4
        Custom = 5
        GPP = 6
        GV3000 = 7
        SD3000ir = 8
        SD3000ir3 = 9
        Acs800SystemWithCtl = 12
        SA3000 = 13
        SA3000Parallel2 = 14
        PF700S = 15
        PF700SII = 16
        PF700VC = 17
        PF755 = 18
        SA3000Parallel1 = 19
        SA3000Parallel3 = 20
        SB3000Parallel1 = 21
        SB3000Parallel2 = 22
        SB3000Parallel3 = 23
        SD3000 = 24
        SD3000PlusRegen = 25
        FP3000 = 26
        SigmaCustom = 27
        Acs800Supply = 28
        LV7000Drive = 29
        LV7000Source = 30
        PowerFlexDigitalDrive = 33
        PBNoScreenChange = 34
    End Enum

    ''' <summary>OverviewColumns.OverviewColumnTypeId (frmExportFullGenericCSV.vb names 1 to 5).</summary>
    Public Enum e_OverviewColumnTypes
        CaptionFeedback = 1
        ValueFeedback = 2
        CaptionPushbutton = 3
        Setpoint = 4
        SectionControl = 5
    End Enum

    ''' <summary>Control of a sectional control column; the editor stores the caption, not the number.</summary>
    Public Enum e_SCControlType
        None
        Slide
        IncDec
    End Enum

    ''' <summary>What a node of the overview editor's tag tree stands for.</summary>
    Public Enum TreeType
        Variables
    End Enum

End Namespace
