''' <summary>
''' Edits a fixture's static DMX values: one "channel,level" line each, the channel counted from
''' the fixture's start address (see DMXFixture.GenerateFixtureString).
''' </summary>
Public Class WindowStaticDMXValuesEditor

    Public Sub New(ByVal values As String)
        InitializeComponent()
        ' The fixture keeps the lines separated by LF; the text box shows them with CR LF.
        txtValues.Text = values.Replace(vbLf, vbCrLf)
    End Sub

    Public ReadOnly Property StaticDMXValues As String
        Get
            Return txtValues.Text.Replace(vbCrLf, vbLf)
        End Get
    End Property

End Class
