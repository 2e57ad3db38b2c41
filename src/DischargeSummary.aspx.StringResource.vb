Partial Class EMR_DischargeSummary
    ''' <summary>
    ''' This build has no string resource for the page's literal markup, and Mono's
    ''' TemplateControl.ReadStringResource throws where the assembly has none. With Nothing, Mono's
    ''' SetStringResourcePointer, WriteUTF8ResourceString and CreateResourceBasedLiteralControl leave
    ''' the literals out and the page renders its server controls.
    ''' </summary>
    Protected Shadows Function ReadStringResource() As Object
        Return Nothing
    End Function
End Class
