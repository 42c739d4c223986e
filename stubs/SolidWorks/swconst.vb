' Stand-in for SolidWorks (the CAD host), which cannot be had here: the constant enums, with only
' the members that the add-in's files use.

Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swLengthUnit_e
        swMM = 0
        swCM = 1
        swMETER = 2
        swINCHES = 3
        swFEET = 4
        swFEETINCHES = 5
        swANGSTROM = 6
        swNANOMETER = 7
        swMICRON = 8
        swMIL = 9
        swUIN = 10
    End Enum

    Public Enum swAngleUnit_e
        swDEGREES = 0
        swRADIANS = 1
        swDEG_MIN = 2
        swDEG_MIN_SEC = 3
    End Enum

    Public Enum swParamType_e
        swParamTypeString = 1
    End Enum

    Public Enum swInConfigurationOpts_e
        swAllConfiguration = 1
        swSpecifyConfiguration = 2
    End Enum

    Public Enum swDimensionDrivenState_e
        swDimensionDriving = 1
    End Enum

    Public Enum swSetValueInConfiguration_e
        swSetValue_InThisConfiguration = 1
    End Enum

    Public Enum swDimensionType_e
        swLinearDimension = 1
        swAngularDimension = 2
        swArcLengthDimension = 3
        swChamferDimension = 4
        swDiameterDimension = 5
        swRadialDimension = 6
        swHorLinearDimension = 7
        swVertLinearDimension = 8
        swOrdinateDimension = 9
        swHorOrdinateDimension = 10
        swVertOrdinateDimension = 11
        swZAxisDimension = 12
        swScalarDimension = 13
    End Enum

    Public Enum swComponentSuppressionState_e
        swComponentSuppressed = 0
        swComponentFullyResolved = 1
    End Enum

    ''' <summary>
    ''' Hidden is 0, since the add-in tests a component's Visible against False.
    ''' </summary>
    Public Enum swComponentVisibilityState_e
        swComponentHidden = 0
        swComponentVisible = 1
    End Enum

    ''' <summary>
    ''' Not a toolbox part is 0, since the add-in also tests ToolboxPartType against 0.
    ''' </summary>
    Public Enum swToolBoxPartType_e
        swNotAToolboxPart = 0
    End Enum

    ''' <summary>
    ''' Flags, combined with Or.
    ''' </summary>
    Public Enum swSaveAsOptions_e
        swSaveAsOptions_Silent = 1
        swSaveAsOptions_SaveReferenced = 2
    End Enum

    Public Enum swUIStates_e
        swIsHiddenInFeatureMgr = 1
    End Enum

End Namespace
