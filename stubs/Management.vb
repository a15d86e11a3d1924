' Stand-in for System.Management (WMI), the Windows management service this machine lacks: every
' query answers an empty collection, as on a machine that reports no processor IDs or USB drives.
Namespace System.Management
    Public Class ManagementObjectSearcher
        Implements IDisposable

        Public Sub New(ByVal queryString As String)
        End Sub

        ''' <summary>
        ''' Get ignores the query string given to the constructor and always returns an empty
        ''' collection, unlike System.Management, which runs that WMI query and returns the objects
        ''' it matches.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Return New ManagementObjectCollection()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements Collections.IEnumerable

        Private ReadOnly mlstObjekti As New Collections.Generic.List(Of ManagementObject)

        Public Function GetEnumerator() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return mlstObjekti.GetEnumerator()
        End Function
    End Class

    Public Class ManagementObject
        Implements IDisposable

        Private ReadOnly mdicSvojstva As New Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return mdicSvojstva(propertyName)
            End Get
        End Property

        Public ReadOnly Property Properties(ByVal propertyName As String) As PropertyData
            Get
                Return New PropertyData(mdicSvojstva(propertyName))
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return ""
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PropertyData
        Public ReadOnly Property Value As Object

        Public Sub New(ByVal objValue As Object)
            Value = objValue
        End Sub
    End Class
End Namespace
