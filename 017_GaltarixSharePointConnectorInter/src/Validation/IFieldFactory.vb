Namespace Validation
''' <summary>
''' Interface for external field factories
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Interface IFieldFactory
    ''' <summary>
    ''' Called to create a new field. If the user cancels the dialog, Nothing will be returned.
    ''' </summary>
    Function ShowCreateDialog() As IExternalField

    ''' <summary>
    ''' Called to create a new field from it's XML represenation.
    ''' </summary>
    Function FromXml(ByVal xml As String) As IExternalField

    ''' <summary>
    ''' Called for a fieldsource, which returns true when ToXml was called.
    ''' The substitudable fields can then use there respective values within
    ''' their own calculation (substitution).
    ''' </summary>
    ''' <param name="oFieldCol">Collection of all substitutable fields with
    ''' reference (Key) to the corresponding DocLib field hashtable entry.</param>
    Function SubstitutableValues(ByRef oFieldCol As Generic.Dictionary(Of Integer, IExternalField)) As Hashtable

    ''' <summary>
    ''' Called for a fieldsource, which returns true when ToXml was called.
    ''' The substitudable fields can then use there respective values within
    ''' their own calculation (substitution)
    ''' </summary>
    ''' <param name="oDataCol">Hashtable with substitution data</param>
    ''' <param name="oFieldCol">Collection of substitutable fields (see
    ''' explanation of parameters for SubstitutableValues()</param>
    Function DoSubstitution(ByRef oDataCol As Hashtable, ByRef oFieldCol As Generic.Dictionary(Of Integer, IExternalField)) As Boolean

    ''' <summary>
    ''' Called to create the field of the named column of a library without a dialog.
    ''' </summary>
    Function Create(ByVal siteUrl As String, ByVal library As String, ByVal columnName As String) As IExternalField
End Interface
End Namespace
