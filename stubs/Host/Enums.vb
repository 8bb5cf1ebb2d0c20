' Stand-in for the host application's object model, not the real host: the host enums that the
' add-in uses. Each value has one name; the numbers are those that the add-in's settings and
' stored data hold.

Namespace Mindjet.MindManager.Interop

    ''' <summary>Library folders returned by Application.Path (values 4 to 11 are used).</summary>
    Public Enum MmDirectory
        mmDirectoryTemplates = 4
        mmDirectoryMapParts = 5
        mmDirectoryStyles = 6
        mmDirectoryIcons = 7
        mmDirectoryImages = 8
        mmDirectoryMarkers = 9
        mmDirectoryBackgrounds = 10
        mmDirectoryMacros = 11
    End Enum

    Public Enum MmDocumentObjectType
        mmDocumentObjectTopic = 1
        mmDocumentObjectBoundary = 2
        mmDocumentObjectRelationship = 3
    End Enum

    ''' <summary>A stand-in map is a map, or a template when its file name ends with .mmat; it is never a blank map.</summary>
    Public Enum MmDocumentType
        mmDocTypeMap = 1
        mmDocTypeTemplate = 2
        mmDocTypeBlankMap = 3
    End Enum

    Public Enum MmDurationUnit
        mmDurationUnitHour = 1
        mmDurationUnitDay = 2
        mmDurationUnitWeek = 3
        mmDurationUnitMonth = 4
    End Enum

    Public Enum MmEventFlag
        mmEventFlagDocumentActivated = &H1
        mmEventFlagDocumentClosed = &H2
        mmEventFlagDocumentSelectionChanged = &H4
        mmEventFlagObjectAdded = &H8
        mmEventFlagObjectDeleted = &H10
        mmEventFlagObjectModified = &H20
        mmEventFlagIdle = &H40
    End Enum

    Public Enum MmEventTime
        mmEventTimeBefore = 1
        mmEventTimeAfter = 2
    End Enum

    Public Enum MmGraphicType
        mmGraphicTypePng = 1
    End Enum

    Public Enum MmIconType
        mmIconTypeStock = 1
        mmIconTypeCustom = 2
        mmIconTypeSystemIcon = 3
    End Enum

    ''' <summary>1-10 are the types the add-in manages; 11-17 are legacy types seen only on import.</summary>
    Public Enum MmMapMarkerGroupType
        mmMapMarkerGroupTypeFillColor = 1
        mmMapMarkerGroupTypeFontColor = 2
        mmMapMarkerGroupTypeTaskPriority = 3
        mmMapMarkerGroupTypeTaskPercentage = 4
        mmMapMarkerGroupTypeResource = 5
        mmMapMarkerGroupTypeIcon = 6
        mmMapMarkerGroupTypeTag = 7
        mmMapMarkerGroupTypeTextMarker = 8
        mmMapMarkerGroupTypeSingleIcon = 9
        mmMapMarkerGroupTypeTextLabel = 10
        mmMapMarkerGroupTypeFlag = 11
        mmMapMarkerGroupTypeSmartTag = 12
        mmMapMarkerGroupTypeStamp = 13
        mmMapMarkerGroupTypeOther = 14
        mmMapMarkerGroupTypeUser = 15
        mmMapMarkerGroupTypeLineColor = 16
        mmMapMarkerGroupTypeLineStyle = 17
    End Enum

    Public Enum MmRange
        mmRangeAllTopics = 1
        mmRangeAllRelationships = 2
        mmRangeMap = 3
    End Enum

    ''' <summary>Stock icons; Icon_.Name gives each one's image name.</summary>
    Public Enum MmStockIcon
        mmIconNone = 0
        mmStockIconTaskPriority1 = 1
        mmStockIconTaskPriority2 = 2
        mmStockIconTaskPriority3 = 3
        mmStockIconTaskPriority4 = 4
        mmStockIconTaskPriority5 = 5
        mmStockIconTaskPriority6 = 6
        mmStockIconTaskPriority7 = 7
        mmStockIconTaskPriority8 = 8
        mmStockIconTaskPriority9 = 9
        mmStockIconTaskComplete0 = 20
        mmStockIconTaskComplete1 = 21
        mmStockIconTaskComplete2 = 22
        mmStockIconTaskComplete3 = 23
        mmStockIconTaskComplete4 = 24
        mmStockIconTaskComplete5 = 25
        mmStockIconTaskComplete6 = 26
        mmStockIconTaskComplete7 = 27
        mmStockIconTaskComplete8 = 28
        mmStockIconFlagRed = 40
        mmStockIconFlagGreen = 41
        mmStockIconFlagBlue = 42
        mmStockIconFlagYellow = 43
        mmStockIconSmileyHappy = 50
        mmStockIconSmileyNeutral = 51
        mmStockIconSmileySad = 52
        mmStockIconArrowUp = 60
        mmStockIconArrowDown = 61
        mmStockIconArrowRight = 62
        mmStockIconCheck = 70
        mmStockIconCross = 71
        mmStockIconQuestion = 72
        mmStockIconExclamation = 73
        mmStockIconStar = 74
        mmStockIconStop = 75
        mmStockIconClock = 76
    End Enum

    Public Enum MmTaskPriority
        mmTaskPriorityNone = 0
        mmTaskPriority1 = 1
        mmTaskPriority2 = 2
        mmTaskPriority3 = 3
        mmTaskPriority4 = 4
        mmTaskPriority5 = 5
        mmTaskPriority6 = 6
        mmTaskPriority7 = 7
        mmTaskPriority8 = 8
        mmTaskPriority9 = 9
    End Enum

    Public Enum MmViewMode
        mmViewMode2DMap = 1
        mmViewModeOutliner = 2
    End Enum

End Namespace
