Namespace SelvaRo
''' -----------------------------------------------------------------------------
''' Project	 : KITS
''' Class	 : ToolBar.ToolbarEnumData
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Consolidate the KITS sheet ID and button types into unique definitions.
''' </summary>
''' -----------------------------------------------------------------------------
Module ToolbarEnumData
    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' The number of buttons on the Sollemex menu.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Const NUMOFSOLLEMEXMENU As Integer = 12


    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Types of button on the toolbar: a popup menu item or a command bar button.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Enum TbParentType
        ''' <summary>
        ''' Values start at 0 and are part of the button key in KitsCommandBars, because TbPopup and
        ''' TbButton numbers overlap. For example, 1 is LossTesting for a menu item but HtmlManual
        ''' for a bar button.
        ''' </summary>
        CommandBarPopup = 0
        CommandBar
    End Enum

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Menu items in the KITS bar.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Enum TbPopup
        ''' <summary>
        ''' Numbering starts at 1 and runs on without gaps. The click handler tests Case ranges over
        ''' these members, so inserting or reordering a member changes which commands fall into each
        ''' range.
        ''' </summary>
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

        ''' <summary>
        ''' The click handler treats LDTerminalIdNames..LDAutotestWait and
        ''' LDSaveAsLog..LDClearDataBA as one range, and LDShowJobDetails..LDShowTestSummary as
        ''' another. Keep these members contiguous and in this order.
        ''' </summary>
        LDTerminalIdNames
        LDTestSetup
        LDPassFailSetup
        LDSetReference
        LDManualEntry
        LDAutotestWait
        LDShowJobDetails
        LDShowPassFail
        LDShowTestSummary
        LDSaveAsLog
        LDLoadToWorkbook
        LDMergeToWorkbook
        LDDownload
        LDClearAll
        LDClearProjInfo
        LDClearData
        LDClearDataAB
        LDClearDataBA

        LTShowJobDetails
        LTShowCable
        LTShowFormula

        DLPrintDataSummary
        DLPrintGraphSummary
        DLPrintGraph
    End Enum

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    ''' Commandbar toolbar buttons.
    ''' </summary>
    ''' ----------------------------------------------------------------------------
    Public Enum TbButton
        ''' <summary>
        ''' The click handler dispatches LPOptions..LPClear and NRSetup..NRClear as ranges, so new
        ''' label-print or report buttons must sit inside those runs.
        ''' </summary>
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

End Module
End Namespace
