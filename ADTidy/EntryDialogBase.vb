''' <summary>
''' This is the shared state for value entry dialogs. Domain, Username and Password are passed on to
''' the directory browse dialogs. The caller sets Condition before showing the dialog.
''' </summary>
Public Class EntryDialogBase
    Inherits System.Windows.Window

    Public Property Domain As String

    Public Property Username As String

    Public Property Password As String


    ''' <summary>
    ''' This should be a clone of the filter condition selected in the main Window
    ''' </summary>
    ''' <value>FilterCondition containing all information about the selected condition</value>
    ''' <returns>FilterCondition</returns>
    ''' <remarks></remarks>
    Public Property Condition As Prinovan.ADTidy.Shared.FilterCondition

    ''' <summary>
    ''' Whether the dialog is being used to edit a value or not. 
    ''' </summary>
    ''' <value>Boolean ture or false</value>
    ''' <returns>Boolean ture or false</returns>
    ''' <remarks></remarks>
    Public Property Editing As Boolean

End Class
