' Turns a template's named data source and filter text into a DataTable for the code generator,
' and remembers every outcome per data source and filter combination. ReadData adds the optional
' application id and key column to the filter text, then checks the module-wide Cache. On a miss
' it rewrites the filter text as a JSON object and deserializes it into that data source's
' CacheItem type. Selected fields of that item go to the matching DataLayer Get call. Failures are
' reported through the engine rather than thrown, and the Finally block stores whatever result was
' reached, including Nothing, so a later identical request returns it without querying or
' reporting again.
Imports Newtonsoft.Json


Namespace DAL
    ''' <summary>
    ''' Code Generator data layer - simply read the data for the templates
    ''' </summary>
    Public Module GeneratorDataLayer


        ''' <summary>
        ''' Results are keyed by data source name, a pipe and the final filter text, e.g.
        ''' "TOPDATA_TAXRETURN|TaxReturnID = 7". Values may be Nothing, because failed and unknown
        ''' lookups are stored as well. This module only adds entries. The key holds the filter text
        ''' exactly as typed, so "TaxReturnID = 7" and "TaxReturnID=7" become separate entries even
        ''' though both produce the same JSON and the same query.
        ''' </summary>
        Friend Cache As New Dictionary(Of String, DataTable)

#Region "ReadData"
        ''' <summary>
        ''' The only function CodeGen needs
        ''' </summary>
        Public Function ReadData(engine As TELRAREL.Common.CodeGen.GeneratorEngine, template As TELRAREL.Common.CodeGen.TemplateSection, dataSourceName As String, appId As Integer?, keyId As Integer?, Optional keyColumn As String = Nothing, Optional filters As String = "") As DataTable
            ' Stays Nothing for an unknown data source, a deserialization that yields no item, or
            ' an exception. filters is passed ByVal, so the additions below change only the local
            ' copy, which then becomes both the cache key and the JSON source; the caller's string
            ' is untouched.
            Dim result As DataTable = Nothing

            ' Errors raised while building the lookup or querying are caught below and reported
            ' through the engine, so the caller receives Nothing instead of an exception.
            Try


                ' The application id is added as "APPID: n" and joined to existing text with a
                ' bare comma. For example, filters "IsActive = True" with appId 3 becomes
                ' "IsActive = True,APPID: 3".
                If appId.HasValue Then
                    filters &= (If(filters = "", "", ",").ToString) & "APPID: " & appId.ToString
                End If

                ' VB string comparison treats a Nothing keyColumn as equal to "", so an omitted
                ' key column skips this step just like an empty one. Both a column name and a
                ' keyId value are needed.
                If keyColumn <> "" AndAlso keyId.HasValue Then
                    ' Joined with a comma and a space, unlike the application id. With filters "",
                    ' appId 3, keyColumn "TaxReturnID" and keyId 9, the text becomes "APPID: 3,
                    ' TaxReturnID: 9". keyColumn ends up as a JSON member name, so it has to be
                    ' spelled as a member of the target CacheItem type.
                    filters &= (If(filters = "", "", ", ").ToString) & keyColumn & ": " & keyId.ToString
                End If

                ' The key is built from the completed filter text, so the same data source with a
                ' different application id or key value is looked up and stored separately. A hit
                ' returns the stored table, which may be Nothing from an earlier failure, and the
                ' earlier error is not reported again.
                If Cache.ContainsKey(dataSourceName & "|" & filters) Then
                    ' TryGetValue writes straight into result. The Finally block then finds the
                    ' key already present and adds nothing.
                    Cache.TryGetValue(dataSourceName & "|" & filters, result)
                Else

                    ' With MissingMemberHandling.Error, a filter name that has no matching member
                    ' on the target CacheItem type makes deserialization throw. Control then goes
                    ' to the Catch block, whose message names the data source, instead of the name
                    ' being silently ignored.
                    Dim JsonSerializerSettings As JsonSerializerSettings = New JsonSerializerSettings With {.MissingMemberHandling = MissingMemberHandling.Error}
                    ' Rewrites SQL-like filter text as a JSON object literal. " AND " becomes a
                    ' comma, and each spelling of "=" becomes a colon, with the spaced forms first
                    ' so no stray spaces remain. True or False directly after a colon is then
                    ' quoted as a string. Example: "IsActive = True AND TaxReturnID = 7" becomes
                    ' {IsActive:"True",TaxReturnID:7}. Property names stay unquoted, which
                    ' Json.NET's reader accepts. Empty filters give "{}", which deserializes to an
                    ' item whose members keep their defaults.
                    Dim filterJson = "{" & filters.Replace(" AND ", ",").Replace(" = ", ":").Replace("= ", ":").Replace(" =", ":").Replace("=", ":").Replace(":True", ":" & Convert.ToChar(34) & "True" & Convert.ToChar(34)).Replace(":False", ":" & Convert.ToChar(34) & "False" & Convert.ToChar(34)) & "}"

                    ' Every recognised name follows one pattern. The deserialized CacheItem only
                    ' carries parameters. The DataLayer Get of the same name returns an item that
                    ' replaces it. A false Success is reported with its ExtendedErrorMessage. Data
                    ' is returned whether or not the call succeeded. Names are matched against
                    ' these upper-case literals, so the caller must pass them in this form.
                    Select Case dataSourceName

                        Case "TAXALIMONY_CODEGEN"
                            ' This step turns free-form filter text into typed parameters. A
                            ' filter value of the wrong JSON kind for a member, or a name the type
                            ' lacks, throws here rather than reaching the query.
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxAlimony_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxAlimony_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Only IsPaid, IsReceived, TaxReturnID, IsActive and IsNotActive
                                ' reach the query, in this positional order. The order of names in
                                ' the filter text does not matter; only this argument list does.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.Get(objCache.IsPaid, objCache.IsReceived, objCache.TaxReturnID, objCache.IsActive, objCache.IsNotActive)
                                ' A failed call is reported but does not return early. Execution
                                ' continues to the assignment of Data below, and that value is
                                ' what the Finally block caches for this key.
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxAlimony_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                ' Data comes from the item Get returned, because objCache was
                                ' reassigned above; the deserialized item no longer exists at this
                                ' point.
                                result = objCache.Data
                            Else
                                ' Reached only if deserialization yields no object. Nothing is
                                ' then cached for this key, and no error goes to the engine.
                                result = Nothing
                            End If

                        Case "TAXCAPITALGAIN_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxCapitalGain_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxCapitalGain_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Only TaxReturnID is passed on, so other members set from the
                                ' filter text have no effect on the rows returned.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxCapitalGain_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXCAPITALGAINPROPERTY_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Takes the same single TaxReturnID argument as the capital gain
                                ' source above.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxCapitalGainProperty_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXCHARITYCONTRIBUTION_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxCharityContribution_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxCharityContribution_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The two fair-market-value flags come before TaxReturnID here.
                                ' The arguments are positional and follow this Get signature, not
                                ' the order in which the filter text names them.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.Get(objCache.IsFairMarketValue5000OrLess, objCache.IsFairMarketValueGreatThan5000, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxCharityContribution_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXDEPENDENT_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxDependent_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxDependent_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' TaxReturnID comes first and then the IsActive/IsNotActive pair,
                                ' whereas the alimony source puts the pair last.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.Get(objCache.TaxReturnID, objCache.IsActive, objCache.IsNotActive)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxDependent_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXDEPENDENTEXPENSE_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxDependentExpense_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxDependentExpense_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The provider id comes before the return id. A template can
                                ' restrict this source to one provider by passing
                                ' TaxDependentProviderID as keyColumn with the id as keyId, since
                                ' that becomes a member in the JSON.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.Get(objCache.TaxDependentProviderID, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxDependentExpense_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXDEPENDENTPROVIDER_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxDependentProvider_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxDependentProvider_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' TSJTypeID is the fourth argument, after the two active flags.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.Get(objCache.TaxReturnID, objCache.IsActive, objCache.IsNotActive, objCache.TSJTypeID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxDependentProvider_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXDEPENDENTPROVIDER_TSJTYPECODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxDependentProvider_TSJTypeCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxDependentProvider_TSJTypeCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The flag comes before the return id here, the reverse of the
                                ' dividend and interest sources.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_TSJTypeCodeGen.Get(objCache.IsActive, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxDependentProvider_TSJTypeCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXDIVIDEND_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxDividend_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxDividend_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' TaxReturnID and then IsActive; the interest source further down
                                ' uses the same pair in the same order.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.Get(objCache.TaxReturnID, objCache.IsActive)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxDividend_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXEMPLOYER_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxEmployer_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxEmployer_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Same argument shape as the dependent source: return id, then the
                                ' active and not-active flags.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.Get(objCache.TaxReturnID, objCache.IsActive, objCache.IsNotActive)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxEmployer_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXEMPLOYMENT_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxEmployment_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxEmployment_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' TaxEmployerID limits the rows to one employer. Like any member,
                                ' it arrives either from the filter text or through keyColumn and
                                ' keyId.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.Get(objCache.TaxReturnID, objCache.TaxEmployerID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxEmployment_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXFBAR_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxFBAR_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxFBAR_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Only the return id is used for this source.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxFBAR_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXGIFT_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxGift_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxGift_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' IsFromCorp and IsFromPerson lead, followed by TaxReturnID and
                                ' TSJTypeID.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.Get(objCache.IsFromCorp, objCache.IsFromPerson, objCache.TaxReturnID, objCache.TSJTypeID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxGift_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXGIFT_TSJTYPECODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxGift_TSJTypeCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxGift_TSJTypeCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Unlike the gift source above, this one ignores TSJTypeID and the
                                ' two flags and takes only the return id.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxGift_TSJTypeCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXHOMEHISTORY_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxHomeHistory_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxHomeHistory_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' IsSpouse and IsTaxPayer follow TaxReturnID. The trip source
                                ' below uses the same order.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.Get(objCache.TaxReturnID, objCache.IsSpouse, objCache.IsTaxPayer)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxHomeHistory_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXHOUSEHOLD_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxHousehold_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxHousehold_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' This source reads IsAllSpouse and IsAllTaxPayer rather than the
                                ' IsSpouse/IsTaxPayer pair used by the home history and trip
                                ' sources. Filter text written for those sources only deserializes
                                ' here if this CacheItem has the same names.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.Get(objCache.TaxReturnID, objCache.IsAllSpouse, objCache.IsAllTaxPayer)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxHousehold_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXINTEREST_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxInterest_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxInterest_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Return id followed by IsActive, matching the dividend source.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.Get(objCache.TaxReturnID, objCache.IsActive)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxInterest_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXIRACONTRIBUTION_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxIRAContribution_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxIRAContribution_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The active flags lead and TaxReturnID comes last.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.Get(objCache.IsActive, objCache.IsNotActive, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxIRAContribution_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPAYMENT_USESTIMATECODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPayment_USEstimateCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPayment_USEstimateCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' IsIRS and IsUSState lead. The extension source below takes the
                                ' same three arguments in the same order.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.Get(objCache.IsIRS, objCache.IsUSState, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPayment_USEstimateCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPAYMENT_USEXTENSIONCODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPayment_USExtensionCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPayment_USExtensionCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.Get(objCache.IsIRS, objCache.IsUSState, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPayment_USExtensionCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPAYMENT_USSTATEPRIORYEARBALANCECODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Only the return id is passed.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPayment_USStatePriorYearBalanceCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPAYMENT_USSTATEREFUNDCODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPayment_USStateRefundCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPayment_USStateRefundCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Same single-argument shape as the prior-year balance source
                                ' above.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPayment_USStateRefundCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPROPERTY_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxProperty_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxProperty_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' IsNonUS sits between TaxReturnID and the active flags.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.Get(objCache.TaxReturnID, objCache.IsNonUS, objCache.IsActive, objCache.IsNotActive)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxProperty_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPROPERTYEXPENSE_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPropertyExpense_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPropertyExpense_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' TaxReturnID comes before TaxPropertyID. The improvement source
                                ' below takes the same two ids in the opposite order, so copied
                                ' argument lists must be reordered.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.Get(objCache.TaxReturnID, objCache.TaxPropertyID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPropertyExpense_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXPROPERTYIMPROVEMENT_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxPropertyImprovement_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxPropertyImprovement_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The property id comes first here, the reverse of the property
                                ' expense source.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.Get(objCache.TaxPropertyID, objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxPropertyImprovement_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXSELFEMPLOYMENT_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxSelfEmployment_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxSelfEmployment_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Five arguments, with IsNotSelfEmploymentUS first and
                                ' HasProformaData last.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.Get(objCache.IsNotSelfEmploymentUS, objCache.TaxReturnID, objCache.IsActive, objCache.IsNotActive, objCache.HasProformaData)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxSelfEmployment_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXSELFEMPLOYMENTEXPENSE_OTHERCODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The return id comes before the self-employment id; the vehicle
                                ' source below puts both ids after its flags.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.Get(objCache.TaxReturnID, objCache.TaxSelfEmploymentID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxSelfEmploymentExpense_OtherCodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXSELFEMPLOYMENTVEHICLE_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' The flags come first, then TaxReturnID and TaxSelfEmploymentID.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.Get(objCache.IsActive, objCache.IsNotActive, objCache.TaxReturnID, objCache.TaxSelfEmploymentID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxSelfEmploymentVehicle_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TAXTRIP_CODEGEN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TaxTrip_CodeGen.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TaxTrip_CodeGen.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Same argument order as the home history source: return id,
                                ' IsSpouse, IsTaxPayer.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.Get(objCache.TaxReturnID, objCache.IsSpouse, objCache.IsTaxPayer)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TaxTrip_CodeGen : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If

                        Case "TOPDATA_TAXRETURN"
                            Dim objCache As TELRAREL.Common.DAL.Silos.TopData_TaxReturn.CacheItem = JsonConvert.DeserializeObject(Of TELRAREL.Common.DAL.Silos.TopData_TaxReturn.CacheItem)(filterJson, JsonSerializerSettings)
                            If objCache IsNot Nothing Then
                                ' Only the return id is passed on for this source.
                                objCache = TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.Get(objCache.TaxReturnID)
                                If Not objCache.Success Then
                                    engine.SetErrorMessage("Generator DataLayer call failed for TopData_TaxReturn : " & objCache.ExtendedErrorMessage, Nothing, True)
                                End If
                                result = objCache.Data
                            Else
                                result = Nothing
                            End If


                        Case Else
                            ' An unmatched name is reported without raising an exception. Because
                            ' result is Nothing and the Finally block caches it, later calls with
                            ' the same name and filters return Nothing without reaching this
                            ' message.
                            engine.SetErrorMessage("Generator DataLayer failed to find datasource for : " & dataSourceName, Nothing, True)
                            result = Nothing
                    End Select
                End If


            Catch ex As Exception

                ' Only this path passes the template to the engine. It is reached, for instance,
                ' when deserialization rejects a filter name or malformed JSON, or when a
                ' DataLayer call throws.
                engine.SetErrorMessage("Exception in DataLayer.ReadData: datasource '" & dataSourceName & "' : " & ex.Message, template, True)
                ' The Nothing set here is also cached by the Finally block, so a failing
                ' combination is tried only once per cache lifetime.
                result = Nothing
            Finally
                ' Runs on every path, including cache hits and exceptions, and stores result only
                ' when the key is new. The ContainsKey check stops Add from throwing on a hit,
                ' where the entry already exists. The key must be built from the same filters
                ' value used for the lookup above, or hits and stores would not line up.
                If Cache.ContainsKey(dataSourceName & "|" & filters) = False Then Cache.Add(dataSourceName & "|" & filters, result)
            End Try

            ' Callers must handle Nothing. Whether an empty table comes back instead depends on
            ' the DataLayer call.
            Return result
        End Function

#End Region

    End Module


End Namespace
