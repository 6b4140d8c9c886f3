' Holds shared enumerations and one constant: a two-way parent kind for toolbar items, and
' numbered identifiers for toolbar buttons and popup menu entries.
Namespace TaltaDor
Module ToolbarEnumData

    ''' <summary>
    ''' With no explicit values, CommandBarPopup is 0 and CommandBar is 1.
    ''' </summary>
    Public Enum TbParentType
        CommandBarPopup
        CommandBar
    End Enum
    Public Const NUMOFSOLLEMEXMENU = 12


    ''' <summary>
    ''' Numbering starts at 1 and rises by one, so NRClear is 18; inserting a member shifts every
    ''' later value.
    ''' </summary>
    Public Enum TbButton
        HtmlManual = 1
        MDConnect
        MDFill
        MDClear
        LPOptions
        LPFill
        LPPrint
        LPOnebyOne
        LPClear
        DLConnect
        DLBottom
        DLLoad
        LTConnect
        LDConnect
        NRConnect
        NRSetup
        NRPopulate
        NRClear
    End Enum

    ''' <summary>
    ''' Also starts at 1, running to DLPrintGraph at 42; HtmlManual here is 12, unlike
    ''' TbButton.HtmlManual at 1.
    ''' </summary>
    Public Enum TbPopup
        LossTesting = 1
        LiveData
        MeterReading
        DataLogging
        MeterDump
        NewReport
        MeterPort
        FormulaKeyword
        SaveTemplate
        OpenTemplate
        WordManual
        HtmlManual
        AboutKits
        GotoWeb
        LDTerminalIdNames
        LDTestSetup
        LDPassFailSetup
        LDSetReference
        LDSecureData
        LDAutotestWait
        LDShowJobDetails
        LDShowPassFail
        LDShowTestSummary
        LDSaveAsLog
        LDLoadToWorkbook
        LDMergeToWorkbook
        LDDownload
        LDSaveAsCsv
        LDLoadCsvToWorkbook
        LDMergeCsvToWorkbook
        LDClearAll
        LDClearProjInfo
        LDClearData
        LDClearDataAB
        LDClearDataBA
        LDKITSUnlinked
        LTShowJobDetails
        LTShowCable
        LTShowFormula
        DLPrintDataSummary
        DLPrintGraphSummary
        DLPrintGraph
    End Enum

End Module
End Namespace
