Imports System
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.ComponentModel

Namespace Design

    Public Class RichTextBoxDesigner
        Inherits System.Web.UI.Design.ControlDesigner

#Region " Methods "
        ''' <summary>
        ''' Any exception thrown while rendering at design time is turned into error markup, so the
        ''' designer surface still shows something.
        ''' </summary>
        Public Overrides Function GetDesignTimeHtml() As String
            Try
                Return MyBase.GetDesignTimeHtml()
            Catch ex As Exception
                'To get around designer errors at development time you should use a
                'Try..Catch and supply PlaceHolder markup.
                Return GetErrorDesignTimeHtml(ex)
            End Try
        End Function

        ''' <summary>
        ''' Shown instead of blank space when the control renders no markup, marking where it sits
        ''' on the page.
        ''' </summary>
        Protected Overrides Function GetEmptyDesignTimeHtml() As String
            'This method allows you to specify what markup to display in the designer
            'when the control has no default content.
            'In this example, instead of displaying white space in the designer, we insert a 
            'text string to mark the location of where the control should be placed.
            Return CreatePlaceHolderDesignTimeHtml("ASPTextBox.MyTextBox")
        End Function

        Protected Overrides Function GetErrorDesignTimeHtml(ByVal e As Exception) As String
            'Here, we use the base class implementation to display an error message
            'rather than custom markup.
            Return MyBase.GetErrorDesignTimeHtml(e)
        End Function

#End Region

    End Class

End Namespace
