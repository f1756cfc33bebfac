' Stand-in for the maker's UCClient library: errors, diagnostics, texts, settings and branding.
' Errors and diagnostics are written to the console; there is no translation.
Imports System.IO

Namespace UCClient

    Public Module Common
        Public gAppName As String = ""
        Public gAppDisplayName As String = ""

        ' The settings: one XML document with a Machine and a User part, kept in a file in the
        ' user's application-data folder.
        Public xCombinedSettings As New dbPacket("Settings")
        Public xMachineSettings As dbPacket = xCombinedSettings.SubPacket("Machine")
        Public xUserSettings As dbPacket = xCombinedSettings.SubPacket("User")
        Private m_SettingsFile As String = SettingsFile("Settings")

        Public Sub DealError(sText As String)
            Console.WriteLine("Error: " & sText)
        End Sub

        Public Sub DiagnosticsOutput(sText As String)
            Console.WriteLine(sText)
        End Sub

        ''' <summary>No translation: &lt;1&gt; and &lt;2&gt; take the parameters.</summary>
        Public Function QT(sText As String, Optional bTranslate As Boolean = True, Optional sParam1 As String = "", Optional sParam2 As String = "") As String
            Return Replace(Replace(sText, "<1>", sParam1), "<2>", sParam2)
        End Function

        Public Function IsTrue(vValue As Object) As Boolean
            Dim sValue As String = Trim(CStr(If(vValue, "")))
            If IsNumeric(sValue) Then Return Val(sValue) <> 0
            Return String.Equals(sValue, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(sValue, "Yes", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function IsFalse(vValue As Object) As Boolean
            Return Not IsTrue(vValue)
        End Function

        ''' <summary>The digits of a text; with bDialChars also + * and #.</summary>
        Public Function DigitsOnly(sText As String, Optional bDialChars As Boolean = False) As String
            Dim sDigits As String = ""
            For Each c As Char In If(sText, "")
                If Char.IsDigit(c) OrElse (bDialChars AndAlso InStr("+*#", c) > 0) Then sDigits &= c
            Next
            Return sDigits
        End Function

        Public Function Exist(sPath As String) As Boolean
            Return File.Exists(sPath) OrElse Directory.Exists(sPath)
        End Function

        Private Function SettingsFile(sName As String) As String
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), sName, "Settings.xml")
        End Function

        ''' <summary>Reads the settings kept under sName, else those kept under sPreviousName.</summary>
        Public Sub LoadSettings(sName As String, Optional sPreviousName As String = "")
            gAppName = sName
            m_SettingsFile = SettingsFile(sName)
            Dim sFile As String = m_SettingsFile
            If Not File.Exists(sFile) AndAlso Len(sPreviousName) > 0 Then sFile = SettingsFile(sPreviousName)
            xCombinedSettings = If(File.Exists(sFile), UCDatabase.StringToPacket(File.ReadAllText(sFile)), New dbPacket("Settings"))
            xMachineSettings = xCombinedSettings.SubPacket("Machine")
            xUserSettings = xCombinedSettings.SubPacket("User")
        End Sub

        Public Sub SaveSettings()
            Directory.CreateDirectory(Path.GetDirectoryName(m_SettingsFile))
            xCombinedSettings.XmlElement.OwnerDocument.Save(m_SettingsFile)
        End Sub

        ''' <summary>A setting by its path, such as "User\Interface\CloseAction".</summary>
        Public Function GetSetting(sPath As String, Optional sDefault As String = "") As String
            Return xCombinedSettings.Value(sPath, sDefault)
        End Function
    End Module

    ''' <summary>
    ''' Branding: values from an optional Branding.xml beside the program, images from an optional
    ''' Branding folder (name.png). What is not branded gives the caller's default or Nothing.
    ''' </summary>
    Public Module libBranding
        Private m_Branding As New dbPacket("Branding")

        Public Sub LoadBranding()
            Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Branding.xml")
            m_Branding = If(File.Exists(sFile), UCDatabase.StringToPacket(File.ReadAllText(sFile)), New dbPacket("Branding"))
        End Sub

        Public Function GetBrandingText(sName As String, Optional sDefault As String = "") As String
            Return m_Branding.Value(sName, sDefault)
        End Function

        Public Function GetBrandingInteger(sName As String, Optional nDefault As Integer = 0) As Integer
            Dim sValue As String = m_Branding.Value(sName)
            Return If(IsNumeric(sValue), CInt(sValue), nDefault)
        End Function

        Public Function GetBrandingImage(sName As String) As Bitmap
            Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Branding", sName & ".png")
            If Not File.Exists(sFile) Then Return Nothing
            Return New Bitmap(New MemoryStream(File.ReadAllBytes(sFile)))
        End Function

        ''' <summary>
        ''' Shows a branded image on a control (a label's or picture box's Image, else its background),
        ''' sized to the image when bSize, mirrored when bMirror. Without one the control stays as it is.
        ''' </summary>
        Public Sub BrandingSetPicture(sName As String, oControl As Control, bSize As Boolean, bMirror As Boolean)
            Dim bmp As Bitmap = GetBrandingImage(sName)
            If bmp Is Nothing Then Exit Sub
            If bMirror Then bmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
            If TypeOf oControl Is Label Then
                CType(oControl, Label).Image = bmp
            ElseIf TypeOf oControl Is PictureBox Then
                CType(oControl, PictureBox).Image = bmp
            Else
                oControl.BackgroundImage = bmp
            End If
            If bSize Then oControl.Size = bmp.Size
        End Sub
    End Module

End Namespace
