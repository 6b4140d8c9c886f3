' Shows one message box when an instance is created, telling the user to select Tools, Addins
' because Renvirix is required. The text is in the language of the current UI culture. The
' constructor does all the work and keeps no state, so each New call shows the message again. Any
' language not listed falls back to the English text.
Namespace SelvaRo
Public Class GlobalRunOnce

    Public Sub New()

        Dim sLanguage As String
        ' The UI culture is used rather than the formatting culture, so the message follows the
        ' display language. The three-letter Windows name is also region-specific: English (United
        ' States) gives ENU, but English (United Kingdom) gives a different code.
        sLanguage = System.Globalization.CultureInfo.CurrentUICulture.ThreeLetterWindowsLanguageName()

        ' Each Case compares the code exactly against one upper-case value and pairs it with a
        ' single MsgBox string. The first match wins, so a duplicate Case further down would never
        ' run.
        Select Case sLanguage

            Case "ENU"
                ' The menu path "Tools, Addins" and the name "Renvirix" should stay the same in
                ' every case when this text changes.
                MsgBox("Please select Tools, Addins - Renvirix required")
            ' MsgBox is modal, so the constructor does not return until the user dismisses the
            ' box, whichever branch runs.
            Case "FRA"
                MsgBox("Veuillez sélectionner Outils, Macros complémentaires - Renvirix requis") 'French
            Case "DEU"
                MsgBox("Bitte einen Extras, Add-Ins auswählen - Renvirix benötigt") 'German
            Case "ESN"
                MsgBox("Seleccione un Herramientas, Complementos - Renvirix requerido") 'Spanish
            Case "ITA"
                MsgBox("Selezionare un Tools, Addins - Renvirix richiesti") 'Italy
            Case "CAT"
                MsgBox("Seleccioneu un Tools, Addins - Renvirix necessari") 'Catalonia
            Case "CSY"
                MsgBox("Vyberte Tools, Addins - Renvirix vyžadováno") 'Czech Republic
            Case "DAN"
                MsgBox("Vælg en Tools, Addins - Renvirix krævet") 'Denmark
            Case "EUQ"
                MsgBox("Hautatu Tools, Addins bat - Renvirix Behar dena") 'Basque
            Case "FIN"
                MsgBox("Valitse Tools, Addins - Renvirix vaaditaan") 'Finland
            Case "HRV"
                MsgBox("Molim odaberite Tools, Addins - Renvirix potrebno") 'Croatia
            Case "HUN"
                MsgBox("Kérjük, válassza ki a Tools, Addins - Renvirix szükséges") 'Hungary
            Case "IND"
                MsgBox("Silahkan pilih Tools, Addins - Renvirix diperlukan") 'Indonesian
            Case "NLD"
                MsgBox("Kies het gewenste Tools, Addins - Renvirix benodigd") 'Netherlands
            Case "NOR"
                MsgBox("Velg en Tools, Addins - Renvirix nødvendig") 'Norway
            Case "PLK"
                MsgBox("Wybierz Tools, Addins - Renvirix wymagany") 'Poland
            Case "PTB"
                MsgBox("Seleccione um Tools, Addins - Renvirix requerido") 'Portugal
            Case "ROM"
                MsgBox("Vă rugăm selectaţi un Tools, Addins - Renvirix necesar") 'Romanian
            Case "SKY"
                MsgBox("Vyberte si Tools, Addins - Renvirix požiadavky") 'Slovakia
            Case "SLV"
                MsgBox("Prosim, izberite Tools, Addins - Renvirix zahtevano") 'Slovenian
            Case "SVE"
                MsgBox("Välj Tools, Addins - Renvirix nödvändig") 'Sweden
            Case "TRK"
                MsgBox("Bir Tools, Addins seçin - Renvirix gereken") 'Turkey
            Case "BGR"
                MsgBox("Моля, изберете Tools, Addins - Renvirix Изисквани") 'Bulgaria
            Case "CHS"
                MsgBox("请选择一个 工具, Addins - Renvirix 要求") 'China
            Case "CHT"
                MsgBox("請選擇一個 Tools, Addins - Renvirix 需要") 'Taiwan
            Case "ELL"
                MsgBox("Επιλέξτε έναν Tools, Addins - Renvirix Απαιτούμενος") 'Greece
            Case "JPN"
                MsgBox("を選択してください。Tools, Addins - Renvirix 必要な") 'Japan
            Case "RUS"
                MsgBox("Выберите Tools, Addins - Renvirix требуется") 'Russia
            Case "THA"
                MsgBox("กรุณาเลือก Tools, Addins - ที่ต้องการ Renvirix") 'Thailand
            ' Takes every code without its own Case, for example the United Kingdom English code,
            ' and shows the same text as the ENU branch. When you edit the English wording, keep
            ' both copies identical.
            Case Else
                MsgBox("Please select Tools, Addins - Renvirix required") 'English default
        End Select
    End Sub

End Class

End Namespace
