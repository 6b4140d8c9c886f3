Namespace WelsaNix
''' <summary>
''' Startup dialog of a new report: the work modes (the sheets the report gets), the meter scan
''' and the secure-data choice. The caller sets iMeterPort and bSecureTag, shows it and reads the
''' fields after OK.
''' </summary>
Public Class frmDlgNew
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Meter port as the tester reports it: a COM number, 100 for USB, 0 or less for none.
    ''' </summary>
    Public iMeterPort As Integer
    Public bSecureTag As Boolean        'secure data by default; changed only when "default" is ticked
    Public bSecureData As Boolean       'secure data for this report
    Public LossTesting As Boolean = True
    Public DataLogging As Boolean
    Public LabelPrinting As Boolean
    Public MeterReading As Boolean
    Public MeterDump As Boolean

    Public Event MeterScan()
    ''' <summary>
    ''' Raised on OK when loss testing is ticked, so the caller runs its setup dialogs; a Cancel
    ''' result keeps this dialog open.
    ''' </summary>
    Public Event StartupSetups(ByRef DialogResult As System.Windows.Forms.DialogResult)

    Private Sub frmDlgNew_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkLossTesting.Checked = LossTesting
        chkDataLogging.Checked = DataLogging
        chkLabelPrinting.Checked = LabelPrinting
        chkMeterReading.Checked = MeterReading
        chkMeterDump.Checked = MeterDump
        chkSecureData.Checked = bSecureTag
        ShowPort()
    End Sub

    Private Sub ShowPort()
        If iMeterPort <= 0 Then
            lblPort.Text = zzzMenuItem1.Text
        ElseIf iMeterPort = 100 Then
            lblPort.Text = zzzMenuItem2.Text
        Else
            lblPort.Text = zzzMenuItem3.Text & " " & iMeterPort
        End If
    End Sub

    Private Sub cmdScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScan.Click
        SetWaitCursor()
        RaiseEvent MeterScan()
        RestoreCursor()
        ShowPort()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK

        LossTesting = chkLossTesting.Checked
        DataLogging = chkDataLogging.Checked
        LabelPrinting = chkLabelPrinting.Checked
        MeterReading = chkMeterReading.Checked
        MeterDump = chkMeterDump.Checked
        bSecureData = chkSecureData.Checked
        If chkSecureDefault.Checked Then bSecureTag = chkSecureData.Checked

        DoDlgSetup = True
        If LossTesting Then RaiseEvent StartupSetups(Result)
        DoDlgSetup = False
        If Result <> System.Windows.Forms.DialogResult.Cancel Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Public Overloads Sub Show()
        ' Modal, so the caller reads the fields after the dialog closes.
        Me.ShowDialog()
    End Sub
End Class
End Namespace
