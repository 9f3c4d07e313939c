' Stand-in for the AjaxControlToolkit's Accordion and AccordionPane (NuGet serves no such package here):
' plain containers that render their child controls inside a div.
Namespace AjaxControlToolkit
    Public Class Accordion
        Inherits Panel
    End Class

    Public Class AccordionPane
        Inherits Panel
    End Class
End Namespace
