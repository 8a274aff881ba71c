Imports System.Data
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Currencies (table Currency, filled from the sheet CURRENCIES of the overhead)"

        ' Currency.CurrencyRate turns an amount in that currency into the currency of the estimate
        ' (amount * CurrencyRate). The currency of the estimate has the rate 1, and so has the empty
        ' currency of rows that name none, so that joins on the currency keep them.

        ''' <summary>The currency of the estimate (the currency its totals are in).</summary>
        Public Function GetMasterCurrency() As String
            Dim text As String = GetInformationText("CurrencyOfEstimate")
            If text = "" Then
                Try
                    text = New RegionInfo(CultureInfo.CurrentCulture.Name).ISOCurrencySymbol
                Catch ex As ArgumentException
                    text = "EUR"
                End Try
            End If
            Return text
        End Function

        ''' <summary>The currency of the estimate.</summary>
        Public Function GetDefaultCurrency() As String
            Return GetMasterCurrency()
        End Function

        ''' <summary>The currency of the estimate.</summary>
        Public Function GetCurrencyOfTheEstimate() As String
            Return GetMasterCurrency()
        End Function

        ''' <summary>The currencies of the estimate (the currency of the estimate first).</summary>
        Public Function GetCurrencies() As List(Of String)
            Dim result As New List(Of String) From {GetMasterCurrency()}
            For Each row As DataRow In GetDataTable("SELECT CurrencyID FROM Currency WHERE CurrencyID <> '' ORDER BY RowID").Rows
                Dim id As String = CStr(row("CurrencyID"))
                If Not result.Contains(id, StringComparer.OrdinalIgnoreCase) Then result.Add(id)
            Next
            Return result
        End Function

        ''' <summary>The rate turning an amount of a currency into the currency of the estimate (1 for it and for an unknown currency).</summary>
        Friend Function GetCurrencyRate(currency As String) As Double
            If String.IsNullOrEmpty(currency) OrElse String.Equals(currency, GetMasterCurrency(), StringComparison.OrdinalIgnoreCase) Then Return 1
            Dim found = Scalar("SELECT CurrencyRate FROM Currency WHERE UPPER(CurrencyID) = UPPER(@ID)", P("@ID", currency))
            If found Is Nothing Then Return 1
            Return CDbl(found)
        End Function

        ''' <summary>Every currency with its rate to the currency of the estimate.</summary>
        Public Function GetCurrencyRates() As Dictionary(Of String, Double)
            Dim result As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For Each id In GetCurrencies()
                result(id) = GetCurrencyRate(id)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Writes the rates of currencies (into the table Currency and the sheet CURRENCIES of the
        ''' overhead). Returns the number of currencies written.
        ''' </summary>
        Public Function WriteCurrencyRates(CurrencyRates As Dictionary(Of String, Double)) As Integer
            If CurrencyRates Is Nothing Then Return 0
            Dim written As Integer = 0
            Dim owned = BeginOwnTransaction()
            Try
                For Each kvp In CurrencyRates
                    If String.IsNullOrEmpty(kvp.Key) OrElse String.Equals(kvp.Key, GetMasterCurrency(), StringComparison.OrdinalIgnoreCase) Then Continue For
                    WriteCurrencyRow(kvp.Key, kvp.Value)
                    written += 1
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            WriteCurrencyRatesIntoOverhead(CurrencyRates)
            SetMightNeedRecalc()
            Return written
        End Function

        Private Sub WriteCurrencyRow(currency As String, rate As Double)
            If ExecSql("UPDATE Currency SET CurrencyRate = @Rate WHERE UPPER(CurrencyID) = UPPER(@ID)", P("@Rate", rate), P("@ID", currency)) = 0 Then
                ExecSql("INSERT INTO Currency (CurrencyID, CurrencyRate) VALUES (@ID, @Rate)", P("@ID", currency), P("@Rate", rate))
            End If
        End Sub

        ''' <summary>Makes sure the currency of the estimate and the empty currency are in the table Currency with the rate 1.</summary>
        Friend Sub EnsureBaseCurrencies()
            WriteCurrencyRow("", 1)
            WriteCurrencyRow(GetMasterCurrency(), 1)
        End Sub

#End Region

    End Class

End Namespace
