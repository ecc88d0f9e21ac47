''' <summary>
''' Collection of snmp community
''' </summary>
<Serializable()> _
Public Class SNMPCommunityCollection
    Implements ICollection
    ''' <summary>
    ''' Backing list of SNMPCommunity objects. The indexer, the enumerator and getList all expose
    ''' this one list.
    ''' </summary>
    Private SNMPArray As ArrayList
    Public Sub New()

        SNMPArray = New ArrayList
    End Sub

    ''' <summary>
    ''' Casts the stored entry. An index outside 0 to Count-1 throws from the ArrayList.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As SNMPCommunity
        Get
            Dim tmpSnmp As SNMPCommunity = CType(SNMPArray.Item(index), SNMPCommunity)
            Return tmpSnmp
        End Get
    End Property

    Public Sub CopyTo(ByVal a As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        SNMPArray.CopyTo(a, index)
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return SNMPArray.Count
        End Get
    End Property
    ''' <summary>
    ''' SyncRoot returns the collection itself and IsSynchronized is False, so any locking is up to
    ''' the caller.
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
        Return SNMPArray.GetEnumerator
    End Function
    Public Sub Clear()
        SNMPArray.Clear()

    End Sub
    ''' <summary>
    ''' Returns the count after adding, not the item's index. Adding to an empty collection returns
    ''' 1 while the item sits at index 0.
    ''' </summary>
    Public Function Add(ByVal newDeviceType As SNMPCommunity) As Integer
        SNMPArray.Add(newDeviceType)
        Return SNMPArray.Count
    End Function
    ''' <summary>
    ''' Removes only the first entry whose ID matches; no match leaves the list unchanged.
    ''' Exceptions, such as from an entry that is not an SNMPCommunity, are swallowed.
    ''' </summary>
    Public Sub Remove(ByVal ID As String)
        Try
            Dim i As Integer
            For i = 0 To SNMPArray.Count - 1
                Dim mySNMP As SNMPCommunity = CType(SNMPArray(i), SNMPCommunity)
                If mySNMP.ID = ID Then
                    SNMPArray.RemoveAt(i)
                    Exit For
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Replaces the first entry with the same ID in place. An unknown ID is not appended, so new
    ''' entries must go through Add.
    ''' </summary>
    Public Sub Save(ByVal CommunityCred As SNMPCommunity)

        Dim i As Integer
        For i = 0 To SNMPArray.Count - 1
            Dim mySNMP As SNMPCommunity = Nothing
            mySNMP = CType(SNMPArray(i), SNMPCommunity)
            If mySNMP.ID = CommunityCred.ID Then
                SNMPArray(i) = CommunityCred
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the live backing list, not a copy, so changes made through it change this
    ''' collection.
    ''' </summary>
    Public Function getList() As ArrayList
        Return SNMPArray
    End Function
    ''' <summary>
    ''' Returns the index of the first entry whose CommunityName equals Community by exact,
    ''' case-sensitive comparison. It returns -1 when nothing matches or an exception occurs.
    ''' </summary>
    Public Function Find(ByVal Community As String) As Integer
        Dim Found As New SNMPCommunity
        Try

            Dim i As Long = 0


            For i = 0 To SNMPArray.Count - 1
                Found = CType(SNMPArray(CInt(i)), SNMPCommunity)
                If Found.CommunityName = Community Then
                    Return CInt(i)
                End If
            Next

            Found = Nothing


        Catch ex As Exception

        End Try
        Return -1

    End Function
    ''' <summary>
    ''' Returns True at the first CommunityName match. Otherwise control falls through to the end,
    ''' and the function returns its default value, False.
    ''' </summary>
    Public Function Exist(ByVal Community As String) As Boolean
        Dim Found As New SNMPCommunity
        Try


            Dim i As Long = 0

            If SNMPArray.Count > 0 Then
                For i = 0 To SNMPArray.Count - 1
                    Found = CType(SNMPArray(CInt(i)), SNMPCommunity)
                    If Found.CommunityName = Community Then
                        Return True
                    End If
                Next
                Found = Nothing
            End If

        Catch ex As Exception

        End Try

    End Function
End Class
