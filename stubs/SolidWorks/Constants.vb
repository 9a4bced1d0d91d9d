' Stand-in for the SolidWorks API constants (swconst): the enumerations and members the add-in uses,
' with SolidWorks' values (swSelectType_e and swSketchSegments_e as listed in SelectOut.vb).

Namespace SolidWorks.Interop.swconst

    ''' <summary>
    ''' SolidWorks also numbers a top left anchor as 1, but this stub has no member for it, so a
    ''' value of 1 has no name here.
    ''' </summary>
    Public Enum swBOMConfigurationAnchorType_e
        swBOMConfigurationAnchor_TopRight = 2
        swBOMConfigurationAnchor_BottomLeft = 3
        swBOMConfigurationAnchor_BottomRight = 4
    End Enum

    Public Enum swCommandItemType_e
        swMenuItem = 1
        swToolbarItem = 2
    End Enum

    Public Enum swComponentVisibility_e
        swComponentHidden = 0
        swComponentVisible = 1
    End Enum

    Public Enum swCrossHatchFilter_e
        swCrossHatchInclude = 0
        swCrossHatchExclude = 1
        swCrossHatchOnly = 2
    End Enum

    ''' <summary>
    ''' Unlike SolidWorks, which also names ordinate (1) and radial (5) dimensions, this stub has no
    ''' members for those values, so a dimension type of 1 or 5 converts only to its bare number.
    ''' </summary>
    Public Enum swDimensionType_e
        swLinearDimension = 2
        swAngularDimension = 3
        swArcLengthDimension = 4
        swDiameterDimension = 6
    End Enum

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swDrawingViewTypes_e
        swDrawingSheet = 1
        swDrawingSectionView = 2
        swDrawingDetailView = 3
    End Enum

    Public Enum swFeatMgrPane_e
        swFeatMgrPaneTop = 0
        swFeatMgrPaneBottom = 1
    End Enum

    Public Enum swInConfigurationOpts_e
        swThisConfiguration = 1
    End Enum

    Public Enum swLeaderStyle_e
        swNO_LEADER = 0
        swSTRAIGHT = 1
        swBENT = 2
        swLS_SMART = 3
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

    ''' <summary>
    ''' SolidWorks defines further line styles after continuous (hidden is 1, phantom 2, and more),
    ''' but only 0 has a name in this stub.
    ''' </summary>
    Public Enum swLineStyles_e
        swLineCONTINUOUS = 0
    End Enum

    Public Enum swMessageBoxBtn_e
        swMbOk = 2
    End Enum

    ''' <summary>
    ''' SolidWorks also has information (2), question (3) and stop (4) icons, but only the warning
    ''' icon is defined in this stub.
    ''' </summary>
    Public Enum swMessageBoxIcon_e
        swMbWarning = 1
    End Enum

    Public Enum swSelectOption_e
        swSelectOptionDefault = 0
    End Enum

    Public Enum swSelectType_e
        swSelEDGES = 1
        swSelFACES = 2
        swSelVERTICES = 3
        swSelDATUMPLANES = 4
        swSelDATUMAXES = 5
        swSelDATUMPOINTS = 6
        swSelOLEITEMS = 7
        swSelATTRIBUTES = 8
        swSelSKETCHES = 9
        swSelSKETCHSEGS = 10
        swSelSKETCHPOINTS = 11
        swSelDRAWINGVIEWS = 12
        swSelGTOLS = 13
        swSelDIMENSIONS = 14
        swSelNOTES = 15
        swSelSECTIONLINES = 16
        swSelDETAILCIRCLES = 17
        swSelSECTIONTEXT = 18
        swSelSHEETS = 19
        swSelCOMPONENTS = 20
        swSelMATES = 21
        swSelBODYFEATURES = 22
        swSelREFCURVES = 23
        swSelEXTSKETCHSEGS = 24
        swSelEXTSKETCHPOINTS = 25
        swSelHELIX = 26
        swSelREFSURFACES = 27
        swSelCENTERMARKS = 28
        swSelINCONTEXTFEAT = 29
        swSelMATEGROUP = 30
        swSelBREAKLINES = 31
        swSelINCONTEXTFEATS = 32
        swSelMATEGROUPS = 33
        swSelSKETCHTEXT = 34
        swSelSFSYMBOLS = 35
        swSelDATUMTAGS = 36
        swSelCOMPPATTERN = 37
        swSelWELDS = 38
        swSelCTHREADS = 39
        swSelDTMTARGS = 40
        swSelPOINTREFS = 41
        swSelDCABINETS = 42
        swSelEXPLVIEWS = 43
        swSelEXPLSTEPS = 44
        swSelEXPLLINES = 45
        swSelSILHOUETTES = 46
        swSelCONFIGURATIONS = 47
        swSelOBJHANDLES = 48
        swSelARROWS = 49
        swSelZONES = 50
        swSelREFEDGES = 51
        swSelREFFACES = 52
        swSelREFSILHOUETTE = 53
        swSelBOMS = 54
        swSelEQNFOLDER = 55
        swSelSKETCHHATCH = 56
        swSelIMPORTFOLDER = 57
        swSelVIEWERHYPERLINK = 58
        swSelMIDPOINTS = 59
        swSelCUSTOMSYMBOLS = 60
        swSelCOORDSYS = 61
        swSelDATUMLINES = 62
        swSelROUTECURVES = 63
        swSelBOMTEMPS = 64
        swSelROUTEPOINTS = 65
        swSelCONNECTIONPOINTS = 66
        swSelROUTESWEEPS = 67
        swSelPOSGROUP = 68
        swSelBROWSERITEM = 69
        swSelFABRICATEDROUTE = 70
        swSelSKETCHPOINTFEAT = 71
        swSelCOMPSDONTOVERRIDE = 72
        swSelLIGHTS = 73
        swSelWIREBODIES = 74
        swSelSURFACEBODIES = 75
        swSelSOLIDBODIES = 76
        swSelFRAMEPOINT = 77
        swSelSURFBODIESFIRST = 78
        swSelMANIPULATORS = 79
        swSelPICTUREBODIES = 80
        swSelSOLIDBODIESFIRST = 81
        swSelLEADERS = 84
        swSelSKETCHBITMAP = 85
        swSelDOWELSYMS = 86
        swSelEXTSKETCHTEXT = 88
        swSelBLOCKINST = 93
        swSelFTRFOLDER = 94
        swSelSKETCHREGION = 95
        swSelSKETCHCONTOUR = 96
        swSelBOMFEATURES = 97
        swSelANNOTATIONTABLES = 98
        swSelBLOCKDEF = 99
        swSelCENTERMARKSYMS = 100
        swSelSIMULATION = 101
        swSelSIMELEMENT = 102
        swSelCENTERLINES = 103
        swSelHOLETABLEFEATS = 104
        swSelHOLETABLEAXES = 105
        swSelWELDMENT = 106
        swSelSUBWELDFOLDER = 107
        swSelEXCLUDEMANIPULATORS = 111
        swSelREVISIONTABLE = 113
        swSelSUBSKETCHINST = 114
        swSelWELDMENTTABLEFEATS = 116
        swSelBODYFOLDER = 118
        swSelREVISIONTABLEFEAT = 119
        swSelSUBATOMFOLDER = 121
        swSelWELDBEADS = 122
        swSelEMBEDLINKDOC = 123
        swSelJOURNAL = 124
        swSelDOCSFOLDER = 125
        swSelCOMMENTSFOLDER = 126
        swSelCOMMENT = 127
        swSelCAMERAS = 136
        swSelMATESUPPLEMENT = 138
        swSelANNOTATIONVIEW = 139
        swSelGENERALTABLEFEAT = 142
        swSelSUBSKETCHDEF = 154
        swSelEVERYTHING = -3
        swSelLOCATIONS = -2
        swSelUNSUPPORTED = -1
    End Enum

    Public Enum swSketchSegments_e
        swSketchLINE = 0
        swSketchARC = 1
        swSketchELLIPSE = 2
        swSketchSPLINE = 3
        swSketchTEXT = 4
        swSketchPARABOLA = 5
    End Enum

    Public Enum swTableHeaderPosition_e
        swTableHeader_Top = 1
        swTableHeader_Bottom = 2
    End Enum

    Public Enum swTextAlignmentVertical_e
        swTextAlignmentTop = 0
        swTextAlignmentMiddle = 1
        swTextAlignmentBottom = 2
    End Enum

    Public Enum swTextJustification_e
        swTextJustificationLeft = 1
        swTextJustificationCenter = 2
        swTextJustificationRight = 3
    End Enum

    Public Enum swTolType_e
        swTolNONE = 0
        swTolBASIC = 1
        swTolBILAT = 2
        swTolLIMIT = 3
        swTolSYMMETRIC = 4
        swTolMIN = 5
        swTolMAX = 6
        swTolMETRIC = 7
        swTolFIT = 7
        swTolFITWITHTOL = 8
        swTolFITTOLONLY = 9
        swTolBLOCK = 10
        swTolGENERAL = 11
    End Enum

    Public Enum swTreeControlItemType_e
        swFeatureManagerItem_Feature = 1
        swFeatureManagerItem_Component = 2
    End Enum

    Public Enum swUserPreferenceOption_e
        swDetailingNoOptionSpecified = 0
        swDetailingDimension = 1
        swDetailingAngleDimension = 2
        swDetailingArcLengthDimension = 3
        swDetailingChamferDimension = 4
        swDetailingDiameterDimension = 5
        swDetailingHoleDimension = 6
        swDetailingLinearDimension = 7
        swDetailingOrdinateDimension = 8
        swDetailingRadiusDimension = 9
    End Enum

    Public Enum swUserPreferenceStringValue_e
        swFileLocationsDocumentTemplates = 6
        swDefaultTemplatePart = 8
    End Enum

    Public Enum swViewEntityType_e
        swViewEntityType_Edge = 1
    End Enum

    Public Enum swViewType_e
        swDrawingSectionView = 2
        swDrawingDetailView = 3
    End Enum

    Public Enum swVisibilityState_e
        swVisibilityStateHide = 1
        swVisibilityStateShown = 2
    End Enum

End Namespace
