' Asks the user, in the language of the current user interface, to enable a required add-in
' through Tools, Addins. The GlobalRunOnce constructor does all the work: it reads the
' three-letter Windows language code of the current UI culture and shows one message box whose
' text matches that code.
Option Strict Off
Option Explicit On

Namespace RendaLio
Public Class GlobalRunOnce

    ''' <summary>
    ''' Because this runs in the constructor, the message appears each time an instance is created;
    ''' nothing here records that it has already been shown.
    ''' </summary>
    Public Sub New()
        Dim sLanguage As String

        'checking the language setting of the user interface
        sLanguage = System.Globalization.CultureInfo.CurrentUICulture.ThreeLetterWindowsLanguageName
        ' Each case is a three-letter Windows language code such as ENU, FRA or DEU, and exactly
        ' one message box is shown for each construction.
        Select Case sLanguage
            Case "ENU"
                MsgBox("Please select Tools, Addins - Kiforms required")
            Case "FRA"
                MsgBox("Veuillez sélectionner Outils, Macros complémentaires - Kiforms requis")
            Case "DEU"
                MsgBox("Bitte einen Extras, Add-Ins auswählen - Kiforms benötigt")
            Case "ESN"
                MsgBox("Seleccione un Herramientas, Complementos - Kiforms requerido")
            Case "ITA"
                MsgBox("Selezionare un Tools, Addins - Kiforms richiesti")
            Case "CAT"
                MsgBox("Seleccioneu un Tools, Addins - Kiforms necessari")
            Case "CSY"
                MsgBox("Vyberte Tools, Addins - Kiforms vyžadováno")
            Case "DAN"
                MsgBox("Vælg en Tools, Addins - Kiforms krævet")
            Case "EUQ"
                MsgBox("Hautatu Tools, Addins bat - Kiforms Behar dena")
            Case "FIN"
                MsgBox("Valitse Tools, Addins - Kiforms vaaditaan")
            Case "HRV"
                MsgBox("Molim odaberite Tools, Addins - Kiforms potrebno")
            Case "HUN"
                MsgBox("Kérjük, válassza ki a Tools, Addins - Kiforms szükséges")
            Case "IND"
                MsgBox("Silahkan pilih Tools, Addins - Kiforms diperlukan")
            Case "NLD"
                MsgBox("Kies het gewenste Tools, Addins - Kiforms benodigd")
            Case "NOR"
                MsgBox("Velg en Tools, Addins - Kiforms nødvendig")
            Case "PLK"
                MsgBox("Wybierz Tools, Addins - Kiforms wymagany")
            Case "PTB"
                MsgBox("Seleccione um Tools, Addins - Kiforms requerido")
            Case "ROM"
                MsgBox("Vă rugăm selectaţi un Tools, Addins - Kiforms necesar")
            Case "SKY"
                MsgBox("Vyberte si Tools, Addins - Kiforms požiadavky")
            Case "SLV"
                MsgBox("Prosim, izberite Tools, Addins - Kiforms zahtevano")
            Case "SVE"
                MsgBox("Välj Tools, Addins - Kiforms nödvändig")
            Case "TRK"
                MsgBox("Bir Tools, Addins seçin - Kiforms gereken")
            Case "BGR"
                MsgBox("Моля, изберете Tools, Addins - Kiforms Изисквани")
            Case "CHS"
                MsgBox("请选择一个 工具, Addins - Kiforms 要求")
            Case "CHT"
                MsgBox("請選擇一個 Tools, Addins - Kiforms 需要")
            Case "ELL"
                MsgBox("Επιλέξτε έναν Tools, Addins - Kiforms Απαιτούμενος")
            Case "JPN"
                MsgBox("を選択してください。Tools, Addins - Kiforms 必要な")
            Case "RUS"
                MsgBox("Выберите Tools, Addins - Kiforms требуется")
            Case "THA"
                MsgBox("กรุณาเลือก Tools, Addins - ที่ต้องการ Kiforms")
            ' Codes not listed above get the same English text as the ENU case, so every
            ' construction shows a message.
            Case Else 'ENU default
                MsgBox("Please select Tools, Addins - Kiforms required")
        End Select

    End Sub
End Class
End Namespace
