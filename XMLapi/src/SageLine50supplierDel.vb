''' <summary>
''' Finds supplier delivery records by account and address number and works out the next free
''' address number for an account. Each lookup replaces rec with a new record object and resets
''' nextID, which only getNextRecord sets.
''' </summary>
Public Class SageLine50supplierDel
    Public rec As SageDataObject280.PurchaseDeliveryRecord
    Public nextID As Integer = 0

    Public Function getRecordByKey(Key As String) As Boolean
        If Key.Contains("_") = False Then
            Return getNextRecord(Key)
        Else
            ' A key like ABC_12 splits into account ABC and address 12, and d(1) is converted to
            ' Long on the call.
            Dim d() As String = Key.Split(New String() {"_"}, StringSplitOptions.None)
            Return getRecord(d(0), d(1))
        End If
    End Function

    Public Function getNextRecord(ACCOUNT_REF As String) As Boolean
        rec = Nothing
        Dim valid As Boolean = False
        Dim eof As Boolean = False
        nextID = 0

        rec = acc.oWS.CreateObject("PurchaseDeliveryRecord")
        rec.MoveFirst()

        ' REFERENCE is the account padded to eight characters; getRecord also appends the address
        ' as four digits, so ABC with 12 gives "ABC     0012".
        Dim Key As String = (ACCOUNT_REF) & Space(8 - Len(ACCOUNT_REF))
        rec.Fields("REFERENCE").Value = Key

        If rec.Find(True) = True Then
            Do

                ' Walks forward while records belong to this account, so nextID ends as the last
                ' matching ADDRESS_REF plus one.
                If rec.Fields("ACCOUNT_REF").Value = ACCOUNT_REF Then
                    nextID = rec.Fields("ADDRESS_REF").Value + 1
                Else
                    eof = True
                End If
            Loop Until eof = True Or rec.MoveNext = False
            Return True
        Else
            Return False
        End If
    End Function

    Public Function getRecord(ACCOUNT_REF As String, ADDRESS_REF As Long) As Boolean
        rec = Nothing
        Dim valid As Boolean = False
        Dim eof As Boolean = False
        nextID = 0

        rec = acc.oWS.CreateObject("PurchaseDeliveryRecord")
        rec.MoveFirst()

        Dim Key As String = (ACCOUNT_REF) & Space(8 - Len(ACCOUNT_REF)) & Format(ADDRESS_REF, "0000")
        rec.Fields("REFERENCE").Value = Key

        If rec.Find(False) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function getNextRecord_ADDRESS_REF(ByVal ACCOUNT_REF) As Long
        ' nextID is already one past the account's last address, or 0 when it has none.
        Call getNextRecord(ACCOUNT_REF)
        rec = Nothing
        ' Max makes an account with no addresses start at 1.
        Return Math.Max(nextID, 1)
    End Function

    Public Sub DisposeOfRecord()
        rec = Nothing
    End Sub
End Class
