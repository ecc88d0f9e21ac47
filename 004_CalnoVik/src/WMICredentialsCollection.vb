''' <summary>
''' WMI credential settings, Collection class
''' </summary>
<Serializable()> _
Public Class WMICredentialsCollection
    Implements ICollection
    ''' <summary>
    ''' Backing list of WMICredentials. The indexer, the enumerator and getList all read this one
    ''' list.
    ''' </summary>
    Private WMIArray As ArrayList

    Public Sub New()

        WMIArray = New ArrayList
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As WMICredentials
        Get
            Dim tmpWMI As WMICredentials = CType(WMIArray.Item(index), WMICredentials)
            Return tmpWMI
        End Get
    End Property

    Public Sub CopyTo(ByVal a As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        WMIArray.CopyTo(a, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return WMIArray.Count
        End Get
    End Property
    ''' <summary>
    ''' SyncRoot returns the collection itself and IsSynchronized is False, so callers do their own
    ''' locking.
    ''' </summary>
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return WMIArray.GetEnumerator
    End Function
    Public Sub Clear()
        WMIArray.Clear()

    End Sub
    ''' <summary>
    ''' Returns the count after adding, which is one more than the new item's index.
    ''' </summary>
    Public Function Add(ByVal WMICred As WMICredentials) As Integer
        WMIArray.Add(WMICred)
        Return WMIArray.Count
    End Function
    ''' <summary>
    ''' Drops only the first entry with a matching ID. No match leaves the list unchanged, and
    ''' exceptions are swallowed.
    ''' </summary>
    Public Sub Remove(ByVal ID As String)
        Try
            Dim i As Integer
            For i = 0 To WMIArray.Count - 1
                Dim myWMICred As WMICredentials = CType(WMIArray(i), WMICredentials)
                If myWMICred.ID = ID Then
                    WMIArray.RemoveAt(i)
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Overwrites the first entry with a matching ID. An unknown ID is not appended, so new
    ''' credentials must be added with Add.
    ''' </summary>
    Public Sub Save(ByVal WMICred As WMICredentials)

        Dim i As Integer
        For i = 0 To WMIArray.Count - 1
            Dim myWMICred As WMICredentials = CType(WMIArray(i), WMICredentials)
            If myWMICred.ID = WMICred.ID Then
                WMIArray(i) = WMICred
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Hands out the live backing list rather than a copy.
    ''' </summary>
    Public Function getList() As ArrayList
        Return WMIArray
    End Function

End Class
