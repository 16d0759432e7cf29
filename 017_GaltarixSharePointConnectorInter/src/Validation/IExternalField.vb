Namespace Validation
''' <summary>
''' Interface for external fields
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Interface IExternalField
    ''' <summary>
    ''' ID (name) of the field.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Flag whether this field can hold more than one value.
    ''' </summary>
    ReadOnly Property MultiValue() As Boolean

    ''' <summary>
    ''' Maximum width of the fields value.
    ''' </summary>
    ReadOnly Property Width() As Short

    ''' <summary>
    ''' Type of the fields value.
    ''' </summary>
    ReadOnly Property SqlType() As Short

    ''' <summary>
    ''' Target URL in DocLib
    ''' </summary>
    Property TargetUrl() As String

    ''' <summary>
    ''' Enables the fieldsource to flag the fields as substitudable. 
    ''' Substitudable fields will be passed to the fieldsource later on, 
    ''' so that the returned value of the fields can then be used within
    ''' other fields.
    ''' </summary>
    Function ToXml() As String

    ''' <summary>
    ''' Called when information about a field should be displayed inside a dialog
    ''' </summary>
    Function ShowProperties() As Boolean

    ''' <summary>
    ''' Whether the field's values can be offered in a dropdown.
    ''' </summary>
    ReadOnly Property SupportsDropdown()

    ''' <summary>
    ''' Whether values outside the field's own set are allowed.
    ''' </summary>
    ReadOnly Property AllowsFillIn() As Boolean
End Interface
End Namespace
