''' <summary>
''' Reaches the designer's controls by name, as a user reaches them on screen.
''' </summary>
Module FormHelpers
    Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Searches nested containers too; Single throws unless exactly one control has the name.
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Sub Click(ByVal form As Form, ByVal button As String)
        Find(Of Button)(form, button).PerformClick()
        ' Processes queued messages so that forms shown, hidden or closed by the click settle
        ' before checks.
        Application.DoEvents()
    End Sub

    Function OpenForm(Of T As Form)() As T
        ' Nothing when no visible form of that type is open.
        Return Application.OpenForms.OfType(Of T)().SingleOrDefault(Function(f) f.Visible)
    End Function

    Sub CloseAll()
        ' ToList copies first, because disposing removes forms from the collection being walked.
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Dispose()
        Next
    End Sub

    ReadOnly Property ScannerConfigFile As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/NORLAVEX/RxConnect/1.0.0.0/scannerconfig.json"
        End Get
    End Property
End Module
