' Finds and caches one customer record from the Sage 200 online REST API, and offers an
' interactive search picker for customers. getRecBy is the shared lookup path. It returns True at
' once when the cached rec already matches the requested key. Otherwise it queries the
' customer_views endpoint with an OData $filter, keeps the first row in rec, and passes the new
' account id to the delivery-address and contact helpers. SearchForTyedSoFar queries the customers
' endpoint. It returns a lone match directly, or it shows a list dialog and can re-fetch the
' chosen code through getRecByCode. ResetAllCache empties rec and cascades to the child helpers,
' and both lookups catch exceptions rather than letting them escape.
Imports System.Windows.Forms
Imports Newtonsoft.Json
Public Class SageLine200Customer
  Inherits Sage200CommonEntityBig

  ''' <summary>
  ''' Endpoint for single-record lookups, kept apart from jsonEndPoint (v1/customers), which the
  ''' search method uses with a different row shape.
  ''' </summary>
  Private jsonEndPointDetail As String = "v1/customer_views"

  ''' <summary>
  ''' Child helpers that must follow the currently loaded customer; getRecBy calls AccountChanged on
  ''' the first two, while lookup is only touched by ResetAllCache.
  ''' </summary>
  Public customer_delivery_addresses As New SageLine200customer_delivery_addresses
  Public customer_contacts As New SageLine200customer_contacts
  Public lookup As New SageLine200customerLookup

  ''' <summary>
  ''' Sets base-class fields that SearchForTyedSoFar reads: the code column is 100 wide, the name
  ''' column 1000, and a width of 0 for the third column keeps it out of view.
  ''' </summary>
  Public Sub New()
    objName = "Customer"
    jsonEndPoint = "v1/customers"

    Search_Col1_width = 100
    Search_Col2_width = 1000
    Search_Col3_width = 0

  End Sub

  ''' <summary>
  ''' rec is cleared first so the next getRecBy cannot short-circuit on a stale record; the child
  ''' helpers are then reset as well.
  ''' </summary>
  Public Overrides Sub ResetAllCache()
    rec = Nothing
    MyBase.ResetAllCache()
    customer_delivery_addresses.ResetAllCache()
    customer_contacts.ResetAllCache()
    lookup.ResetAllCache()
  End Sub

  ''' <summary>
  ''' Same as getRecBy with a default search by reference; on True the matching record is also left
  ''' in rec for the caller to read.
  ''' </summary>
  Public Function validate(code As String, Optional searchType As custSuppSearchTypes = custSuppSearchTypes.code) As Boolean
    Return getRecBy(searchType, code)
  End Function

  Public Function getRecByCode(code As String) As Boolean
    Return getRecBy(custSuppSearchTypes.code, code)
  End Function
  Public Function getRecByID(code As String) As Boolean
    Return getRecBy(custSuppSearchTypes.id, code)
  End Function
  Public Function getRecByShortName(code As String) As Boolean
    Return getRecBy(custSuppSearchTypes.shortname, code)
  End Function


  ''' <summary>
  ''' Last successfully loaded record, acting both as the one-entry cache checked by getRecBy and as
  ''' the result callers read after a True return.
  ''' </summary>
  Public Property rec As customer_views
  ''' <summary>
  ''' Row shape for the customer_views endpoint; Newtonsoft maps JSON fields to these properties by
  ''' name, so renaming a property breaks that field's mapping.
  ''' </summary>
  Public Class customer_views
    Public Property id As Long
    Public Property reference As String
    Public Property name As String
    Public Property short_name As String
    Public Property country_code_id As Long
    Public Property country_code As String
    Public Property currency_id As Long
    Public Property currency_name As String
    Public Property currency_symbol As String
    Public Property currency_iso_code_id As Long
    Public Property currency_iso_code As String
    Public Property currency_iso_code_name As String
    Public Property balance As Double
    Public Property base_balance As Double
    Public Property credit_limit As Double
    Public Property vat_number As String
    Public Property default_tax_rate_id As Long
    Public Property default_tax_rate_code As Long
    Public Property default_tax_rate_name As String
    Public Property default_tax_rate As Double
    Public Property default_order_priority As String
    Public Property default_nominal_account_number As String
    Public Property default_nominal_cost_centre As String
    Public Property default_nominal_department As String
    Public Property early_settlement_discount_percent As Double
    Public Property days_early_settlement_disc_applies As Long
    Public Property payment_terms_in_days As Long
    Public Property payment_terms_id As Long
    Public Property payment_terms As String
    Public Property discount_group_id As Long
    Public Property discount_group_name As String
    Public Property discount_group_description As String
    Public Property price_band_id As Long
    Public Property price_band_name As String
    Public Property price_band_description As String
    Public Property use_consolidated_billing As Boolean
    Public Property invoice_line_discount_percent As Double
    Public Property invoice_discount_percent As Double
    Public Property account_is_on_hold As Boolean
    Public Property account_status_type As String
    Public Property account_type As String
    Public Property value_of_current_orders_in_sop As Double
    Public Property date_account_details_last_changed As Date
    Public Property date_of_last_transaction As Date
    Public Property date_time_created As Date
    Public Property trading_terms As String
    Public Property credit_reference As String
    Public Property credit_bureau_id As Long
    Public Property credit_bureau_name As String
    Public Property credit_position_id As Long
    Public Property credit_position_name As String
    Public Property average_time_to_pay As Long
    Public Property last_credit_review As Date
    Public Property next_credit_review As Date
    Public Property application_date As Date
    Public Property date_received As Date
    Public Property terms_agreed As Boolean
    Public Property use_tax_code_as_default As Boolean
    Public Property duns_code As String
    Public Property telephone_area_code As String
    Public Property telephone_country_code As String
    Public Property telephone_subscriber_number As String
    Public Property fax_area_code As String
    Public Property fax_country_code As String
    Public Property fax_subscriber_number As String
    Public Property website As String
    Public Property analysis_code_1 As String
    Public Property analysis_code_2 As String
    Public Property analysis_code_3 As String
    Public Property analysis_code_4 As String
    Public Property analysis_code_5 As String
    Public Property customer_location_id As Long
    Public Property customer_location_address_line_1 As String
    Public Property customer_location_address_line_2 As String
    Public Property customer_location_address_line_3 As String
    Public Property customer_location_address_line_4 As String
    Public Property customer_location_post_code As String
    Public Property customer_location_city As String
    Public Property customer_location_county As String
    Public Property customer_location_country As String
    Public Property customer_location_full_address As String
    Public Property customer_location_date_time_created As Date
    Public Property customer_location_country_code_id As Long
    Public Property customer_location_country_code As String
    Public Property customer_location_country_code_name As String
    Public Property customer_location_type As String
    Public Property customer_location_address_country_code_id As Long
    Public Property customer_location_address_country_code As String
    Public Property customer_location_address_country_code_name As String
    Public Property date_time_updated As Date
  End Class


  ''' <summary>
  ''' Returns True when a customer matching the key is cached or was fetched, and False on empty
  ''' input, no match or any caught error; on False, rec keeps whatever it held before.
  ''' </summary>
  Private Function getRecBy(searchType As custSuppSearchTypes, queryTxt As String) As Boolean
    getRecBy = False

    ' An empty key returns False without calling the API.
    If queryTxt = "" Then
      getRecBy = False

      Exit Function
    End If

    Try

      ' so we can stop it doing a database hit just because the same app is asking about the same customer!

      If Not IsNothing(rec) Then

        ' Cache check against the same field the search would filter on. For example, with
        ' rec.reference "ABC001", a code search for "ABC001" returns True with no network call and
        ' without re-notifying the child helpers.
        Select Case searchType
          Case custSuppSearchTypes.code
            If (rec.reference = queryTxt) Then
              getRecBy = True
              Exit Function
            End If
          Case custSuppSearchTypes.id
            ' CDbl throws on non-numeric text, which lands in the general Catch, sets
            ' DataErrorText and returns False.
            If (rec.id = CDbl(queryTxt)) Then
              getRecBy = True
              Exit Function
            End If

          Case custSuppSearchTypes.shortname
            If (rec.short_name = queryTxt) Then
              getRecBy = True
              Exit Function
            End If

        End Select
      End If

      ' Makes sure apiClient exists before any Get call.
      checkCreateAPIClient()

      Dim json As String = ""

      Select Case searchType
        Case custSuppSearchTypes.code
          ' Single quotes are doubled so the value stays inside the OData string literal: O'Brien
          ' becomes 'O''Brien'.
          json = apiClient.Get(jsonEndPointDetail & "?$filter=reference eq '" & Replace(queryTxt, "'", "''") & "'")
        Case custSuppSearchTypes.id
          ' Id is sent as an unquoted numeric literal and inserted as given.
          json = apiClient.Get(jsonEndPointDetail & "?$filter=id eq " & queryTxt)
        Case custSuppSearchTypes.shortname
          json = apiClient.Get(jsonEndPointDetail & "?$filter=short_name eq '" & Replace(queryTxt, "'", "''") & "'")
      End Select

      ' An empty response falls through to a False return.
      If Not json = "" Then

        Dim details = JsonConvert.DeserializeObject(Of IEnumerable(Of customer_views))(json)

        ' Only the first row is used when several match; the child helpers are pointed at its id
        ' so their data follows the new customer.
        If details.Count > 0 Then
          rec = details(0)
          customer_delivery_addresses.AccountChanged(rec.id)
          customer_contacts.AccountChanged(rec.id)

          getRecBy = True
          Exit Function
        End If

      End If

    Catch ex As AggregateException
      HandleAggregateException(ex)
    Catch ex As APIClientLibrary.APIClientException
      HandleAPIClientException(ex)
    Catch ex As Exception
      DataErrorText = ex.Message
    End Try

  End Function


  ''' <summary>
  ''' Returns the chosen reference, or "reference, name" when andReturnCommaName is set, and an
  ''' empty string when nothing matches, the dialog is not confirmed or an error is caught.
  ''' </summary>
  Public Function SearchForTyedSoFar(TyedSoFar As String, Optional andReturnCommaName As Boolean = False, Optional WindowTitle As String = "") As String

    SearchForTyedSoFar = ""

    ' Default title such as "Search for Customers", built from objName.
    If WindowTitle = "" Then WindowTitle = "Search for " & objName & "s"

    Try
      Dim rowC As Long = 0
      Dim firstCode As String = ""
      Dim firstName As String = ""


      checkCreateAPIClient()

      ' Matches rows whose reference starts with the typed text or whose name contains it; only
      ' four fields are selected, so the other customers properties keep their default values.
      Dim json As String = apiClient.Get(jsonEndPoint & "?$select=id,reference,name,short_name&$filter=startswith(reference, '" & Replace(TyedSoFar, "'", "''") & "') or contains(name, '" & Replace(TyedSoFar, "'", "''") & "') ")

      If Not json = "" Then
        ' The dialog is built and filled before the row count is known, but it is only shown when
        ' more than one row came back.
        Dim searchWin As New frmDisplayList3Col

        searchWin.ListViewBox.Items.Clear()

        Dim details = JsonConvert.DeserializeObject(Of IEnumerable(Of customers))(json)

        For Each cust As customers In details

          ' The first row is remembered so a single match can be returned without the dialog.
          If (rowC = 0) Then
            firstCode = cust.reference
            firstName = cust.name
          End If

          Dim lvi As New ListViewItem
          lvi.Text = cust.reference

          ' Preselects the first row so the dialog opens with an item highlighted.
          If rowC = 0 Then lvi.Selected = True

          lvi.SubItems.Add(cust.name)
          searchWin.ListViewBox.Items.Add(lvi)

          rowC = rowC + 1

        Next

        ' if only one then just return it
        If (rowC = 1) Then
          ' With exactly one match no dialog appears. For example, typing "AC" that matches only
          ' ABC001 "Acme" returns "ABC001, Acme" with the comma option, otherwise "ABC001".
          If andReturnCommaName Then
            SearchForTyedSoFar = firstCode & ", " & firstName
          Else
            SearchForTyedSoFar = firstCode
          End If

        Else


          ' Zero rows leave the result as an empty string.
          If rowC > 0 Then

            searchWin.Text = WindowTitle


            searchWin.SetColWidth(0, "", Search_Col1_width)
            searchWin.SetColWidth(1, "", Search_Col2_width)
            searchWin.SetColWidth(2, "", Search_Col3_width)

            Dim res As DialogResult = searchWin.ShowDialog
            ' Only a confirmed selection sets the result; ret_Code holds the reference from the
            ' first column.
            If searchWin.retOk Then
              SearchForTyedSoFar = searchWin.ret_Code

              If andReturnCommaName Then
                ' The name is re-fetched through getRecByCode, which also replaces rec and
                ' notifies the child helpers; if that lookup fails, the bare code is returned.
                If getRecByCode(SearchForTyedSoFar) Then SearchForTyedSoFar = SearchForTyedSoFar & ", " & rec.name

              End If

            End If

          End If
        End If
      End If

    Catch ex As AggregateException
      HandleAggregateException(ex)
    Catch ex As APIClientLibrary.APIClientException
      HandleAPIClientException(ex)
    Catch ex As Exception
      DataErrorText = ex.Message
    End Try

  End Function
  ''' <summary>
  ''' Row shape for the v1/customers endpoint used by the search; main_address maps a nested JSON
  ''' object.
  ''' </summary>
  Public Class customers

    Public Property id As Long
    Public Property reference As String
    Public Property name As String
    Public Property short_name As String
    Public Property balance As Double
    Public Property on_hold As Boolean
    Public Property account_status_type As String
    Public Property currency_id As Long
    Public Property exchange_rate_type As String
    Public Property telephone_country_code As String
    Public Property telephone_area_code As String
    Public Property telephone_subscriber_number As String
    Public Property fax_country_code As String
    Public Property fax_area_code As String
    Public Property fax_subscriber_number As String
    Public Property website As String
    Public Property credit_limit As Double
    Public Property country_code_id As Long
    Public Property default_tax_code_id As Long
    Public Property vat_number As String
    Public Property duns_code As String
    Public Property analysis_code_1 As String
    Public Property analysis_code_2 As String
    Public Property analysis_code_3 As String
    Public Property analysis_code_4 As String
    Public Property analysis_code_5 As String
    Public Property average_time_to_pay As Long
    Public Property value_of_current_orders_in_sop As Double
    Public Property date_time_updated As Date
    Public Property main_address As mainAddressClass

  End Class
  ''' <summary>
  ''' Nested address object within a customers row, deserialized by property name like the other
  ''' shapes.
  ''' </summary>
  Public Class mainAddressClass
    Public Property customer_id As Long
    Public Property id As Long
    Public Property address_1 As String
    Public Property address_2 As String
    Public Property address_3 As String
    Public Property address_4 As String
    Public Property city As String
    Public Property county As String
    Public Property postcode As String
    Public Property address_country_code_id As Long
    Public Property date_time_updated As Date
  End Class
End Class
