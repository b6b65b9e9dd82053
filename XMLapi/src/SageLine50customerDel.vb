''' <summary>
''' Looks up delivery addresses of a sales account through a SalesDeliveryRecord object created from
''' the shared acc.oWS workspace. Each lookup builds a search reference from the account padded to
''' eight characters, optionally followed by a four-digit address number. Each call replaces rec and
''' resets nextID, so callers must read them before the next lookup.
''' </summary>
Public Class SageLine50customerDel
    Public rec As SageDataObject280.SalesDeliveryRecord
    Public nextID As Integer = 0
    Public Function getRecordByKey(ByVal Key As String) As Boolean
        ' "ABC_3" opens address 3 of ABC. A key without "_" computes nextID and returns whether
        ' the account has any address.
        If Key.Contains("_") = False Then
            Return getNextRecord(Key)
        Else
            Dim d() As String = Key.Split({"_"}, StringSplitOptions.None)
            Return (getRecord(d(0), d(1)))

        End If
    End Function
    ''' <summary>
    ''' Starts at the account's first delivery address and walks forward while ACCOUNT_REF still
    ''' matches. nextID ends one past the ADDRESS_REF of the last matching record, so addresses 1, 2
    ''' and 5 in that order give 6.
    ''' </summary>
    Public Function getNextRecord(ByVal ACCOUNT_REF As String) As Boolean
        rec = Nothing
        rec = acc.oWS.CreateObject("SalesDeliveryRecord")
        Dim found As Boolean = False
        Dim atEnd As Boolean = False
        nextID = 0
        rec.MoveFirst()
        ' References are padded with spaces to eight characters, so "ABC" becomes "ABC" plus five
        ' spaces. A reference must be at most eight characters, since Space rejects a negative
        ' count.
        Dim findStr As String = ACCOUNT_REF & Space(8 - Len(ACCOUNT_REF))
        With rec.Fields
            .Item("REFERENCE").Value = findStr
        End With
        If rec.Find(True) Then

            Do
                With rec.Fields
                    If .Item("ACCOUNT_REF").Value = ACCOUNT_REF Then
                        nextID = .Item("ADDRESS_REF").Value + 1
                    Else
                        atEnd = True
                    End If
                End With
            Loop Until atEnd Or rec.MoveNext = False

            Return (True)
        Else
            Return (False)
        End If
    End Function
    Public Function getRecord(ByVal ACCOUNT_REF As String, ByVal ADDRESS_REF As Long) As Boolean
        rec = Nothing
        Dim found As Boolean = False, atEnd As Boolean = False
        nextID = 0
        rec = acc.oWS.CreateObject("SalesDeliveryRecord")
        rec.MoveFirst()
        ' For example, account "ABC" with address 3 searches for "ABC     0003".
        Dim findStr As String = ACCOUNT_REF & Space(8 - Len(ACCOUNT_REF)) & Format(ADDRESS_REF, "0000")
        rec.Fields.Item("REFERENCE").Value = findStr
        If rec.Find(False) Then
            Return (True)
        Else
            Return (False)
        End If
    End Function
    Public Function getNextRecord_ADDRESS_REF(ByVal ACCOUNT_REF) As Long
        ' nextID is already one past the account's last address, or 0 when it has none.
        Call getNextRecord(ACCOUNT_REF)
        rec = Nothing
        ' An account with no addresses gives 1 here.
        Return (Math.Max(nextID, 1))
    End Function
    Public Sub DisposeOfRecord()
        rec = Nothing
    End Sub
End Class
