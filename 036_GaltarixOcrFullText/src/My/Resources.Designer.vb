Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's strings (My\Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galtarix.OcrFullText.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property strBatchOpened() As String
            Get
                Return ResourceManager.GetString("strBatchOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strBatchName() As String
            Get
                Return ResourceManager.GetString("strBatchName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strClass() As String
            Get
                Return ResourceManager.GetString("strClass", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strForm() As String
            Get
                Return ResourceManager.GetString("strForm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDocumentOpened() As String
            Get
                Return ResourceManager.GetString("strDocumentOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDocumentConverted() As String
            Get
                Return ResourceManager.GetString("strDocumentConverted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strConfidence() As String
            Get
                Return ResourceManager.GetString("strConfidence", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDocumentCompressed() As String
            Get
                Return ResourceManager.GetString("strDocumentCompressed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strBatchClosed() As String
            Get
                Return ResourceManager.GetString("strBatchClosed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDocumentError() As String
            Get
                Return ResourceManager.GetString("strDocumentError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strGeneralError() As String
            Get
                Return ResourceManager.GetString("strGeneralError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStatSearching() As String
            Get
                Return ResourceManager.GetString("strStatSearching", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStatReadingPage() As String
            Get
                Return ResourceManager.GetString("strStatReadingPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStatConvDoc() As String
            Get
                Return ResourceManager.GetString("strStatConvDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strStatInDoc() As String
            Get
                Return ResourceManager.GetString("strStatInDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strOf() As String
            Get
                Return ResourceManager.GetString("strOf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSeconds() As String
            Get
                Return ResourceManager.GetString("strSeconds", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
