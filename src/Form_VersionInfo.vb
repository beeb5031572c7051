Public Class Form_VersionInfo

    ''─────────────────────────────────────────────────────────────────────────
    ''  言語種別読込みプロパティ
    ''─────────────────────────────────────────────────────────────────────────
    Public ReadOnly Property LanguageFile() As String
        Get
            Return _sLangFileName
        End Get
    End Property
    ''' <summary>
    ''' Set once in New; Shown reads it again for localization.
    ''' </summary>
    Private _sLangFileName As String = ""

    '''─────────────────────────────────────────────────────────────────────────
    ''' <summary>多言語化する時に利用する使われる
    '''  <para>                                                                </para>
    '''─────────────────────────────────────────────────────────────────────────
    Public Sub New(ByVal sCaption As String, ByVal stLangData As LanguageData_t)
        InitializeComponent()

        _sLangFileName = stLangData.sLanguageFilePath

        ' Set the text.
        Text = sCaption
        ' Initialize all labels.
        Dim tmpBmp As New Bitmap(My.Resources.アイコン)
        ' With no argument, MakeTransparent uses the bitmap's lower-left pixel colour as the
        ' transparent colour; the copy leaves the resource image unchanged.
        tmpBmp.MakeTransparent()
        PictureBox1.Image = tmpBmp
        ' The designer text of Version acts as the format string: {0} receives the major version
        ' and {1} the minor.
        Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Form_VersionInfo_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim font As New Font("Arial", 10, FontStyle.Regular)
        TextBox_Copyright.Font = font
        Dim pos As Integer
        Dim lineCount As Integer = 0
        Dim ControlList As Control.ControlCollection = Controls
        ' Localization runs before counting, because the translated text decides how many lines
        ' there are.
        SetControlLanguage(ControlList, "VERSION_INFORMATION", _sLangFileName)

        Do
            lineCount += 1
            pos = TextBox_Copyright.GetFirstCharIndexFromLine(lineCount)
        Loop While pos >= 0


        Dim lineSize As Size = TextRenderer.MeasureText(" ", font)
        ' The height of one line of the font times lineCount, plus Margin.Vertical (12); a height
        ' of 16 and 4 lines give 76.
        TextBox_Copyright.Height = (lineSize.Height * lineCount) + TextBox_Copyright.Margin.Vertical

    End Sub

End Class
