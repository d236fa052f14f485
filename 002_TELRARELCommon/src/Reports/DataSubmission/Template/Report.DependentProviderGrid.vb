' Adds a child care provider details block to the report being built for a tax return. A question
' screen lookup (screen 201) for the return acts as a gate, and nothing is written when it comes
' back empty. Otherwise the method lists the return's providers, loads each one by its ID, and
' adds a labelled non-breaking section for each field that has a value. Every lookup follows one
' pattern: a failed cache item throws, and a lookup that should yield one record throws with a
' second flag when it does not. Captions come from a caption helper keyed by a control number plus
' the report's client, return type, year, spouse and workflow fields.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.DataSubmission.Template

Partial Public Class Report
    Implements IReport

#Region "Pull in from properties in the -PDF generator partial class"

#End Region

#Region "Sub report methods"

    Private Sub TaxReturn_DependentProviderGrid()

        Dim result As DAL.Framework.CacheItem

        ' The question screen result is used only as a presence check, and Nothing is passed as
        ' its first argument.
        result = Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.Get(Nothing, _taxReturnID, 201)
        If Not result.Success Then
            Throw New Structures.CacheItemException(result)
        End If

        ' An empty result means no heading and no provider sections at all.
        If Not result.IsEmpty Then

            Dim taxDependentProvider_SimpleList As DAL.Framework.CacheItem

            taxDependentProvider_SimpleList = Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.Get(_taxReturnID)
            If Not taxDependentProvider_SimpleList.Success Then
                Throw New Structures.CacheItemException(taxDependentProvider_SimpleList)
            End If

            ' The heading is added once before the loop. If no row carries a provider ID, it still
            ' appears with nothing beneath it.
            _report.AddTextSection("Child Care Provider Details")

            For Each row As DataRow In taxDependentProvider_SimpleList.Data.Rows()
                Dim taxDependentProviderID As Integer? = row.Field(Of Integer?)(DAL.Silos.TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERID)
                ' Rows with a null provider ID are skipped entirely, including their spacer and
                ' separator line.
                If taxDependentProviderID.HasValue() Then

                    Dim taxDependentProvider As DAL.Framework.CacheItem

                    ' The ID is read from the row again here rather than reusing
                    ' taxDependentProviderID, but it is the same value.
                    taxDependentProvider = Helpers.RENNONOR.DataLayer.TaxDependentProvider.Get(row.Field(Of Integer?)(DAL.Silos.TaxDependentProvider_SimpleList.Fields.TAXDEPENDENTPROVIDERID))
                    If Not taxDependentProvider.Success Then
                        Throw New Structures.CacheItemException(taxDependentProvider)
                    End If
                    ' The single-row check guarantees that every later Rows(0) read is valid. Zero
                    ' or several rows throw, with True as the second argument.
                    If Not taxDependentProvider.IsSingleRow Then
                        Throw New Structures.CacheItemException(taxDependentProvider, True)
                    End If

                    Dim TSJTypeID = taxDependentProvider.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDependentProvider.Fields.TSJTYPEID)
                    ' A null type ID leaves this section out rather than printing an empty value.
                    ' The type name needs a second lookup because the provider row holds only the
                    ' ID.
                    If TSJTypeID.HasValue() Then

                        Dim noB_SectionChildCareProviderType As New NonBreakingTextSection(_report.PageType)

                        noB_SectionChildCareProviderType.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(50068, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        Dim tsjType As DAL.Framework.CacheItem
                        ' The False argument is passed to the type lookup alongside the ID.
                        tsjType = Helpers.RENNONOR.DataLayer.TSJType.Get(taxDependentProvider.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDependentProvider.Fields.TSJTYPEID), False)
                        If Not tsjType.Success Then
                            Throw New Structures.CacheItemException(tsjType)
                        End If
                        If Not tsjType.IsSingleRow Then
                            Throw New Structures.CacheItemException(tsjType, True)
                        End If

                        ' Value paragraphs pass True as the second argument while caption
                        ' paragraphs pass nothing, so each section is one caption followed by one
                        ' flagged value.
                        noB_SectionChildCareProviderType.AddParagraph(tsjType.Data.Rows(0).Field(Of String)(DAL.Silos.TSJType.Fields.TSJTYPENAME), True)

                        _report.AddSection(noB_SectionChildCareProviderType)

                    End If

                    ' This section follows the same pattern as the type section: a null ID skips
                    ' it, and otherwise the name is fetched through its own single-row lookup.
                    Dim providerType = taxDependentProvider.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERTYPEID)
                    If providerType.HasValue Then
                        Dim noB_SectionChildCareProviderNatureOfProvision As New NonBreakingTextSection(_report.PageType)

                        noB_SectionChildCareProviderNatureOfProvision.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(50039, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        Dim taxDependentProvider_SimpleList2 As DAL.Framework.CacheItem
                        ' Despite its name, this variable holds the single provider type record,
                        ' not a provider list.
                        taxDependentProvider_SimpleList2 = Helpers.RENNONOR.DataLayer.ProviderType.Get(taxDependentProvider.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERTYPEID))
                        If Not taxDependentProvider_SimpleList2.Success Then
                            Throw New Structures.CacheItemException(taxDependentProvider_SimpleList2)
                        End If
                        If Not taxDependentProvider_SimpleList2.IsSingleRow Then
                            Throw New Structures.CacheItemException(taxDependentProvider_SimpleList2, True)
                        End If
                        noB_SectionChildCareProviderNatureOfProvision.AddParagraph(taxDependentProvider_SimpleList2.Data.Rows(0).Field(Of String)(DAL.Silos.ProviderType.Fields.PROVIDERTYPENAME), True)


                        _report.AddSection(noB_SectionChildCareProviderNatureOfProvision)
                    End If

                    ' Text fields are tested only against Nothing, so an empty string still
                    ' produces a section with a blank value.
                    If taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERNAME) IsNot Nothing Then
                        Dim noB_SectionChildCareProviderName As New NonBreakingTextSection(_report.PageType)

                        noB_SectionChildCareProviderName.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(50038, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        noB_SectionChildCareProviderName.AddParagraph(taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERNAME), True)

                        _report.AddSection(noB_SectionChildCareProviderName)

                    End If

                    ' The reference section appears only when the reference field is not Nothing.
                    If taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERREF) IsNot Nothing Then
                        Dim noB_SectionChildCareProviderRefereneNumber As New NonBreakingTextSection(_report.PageType)

                        noB_SectionChildCareProviderRefereneNumber.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(50037, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        noB_SectionChildCareProviderRefereneNumber.AddParagraph(taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERREF), True)

                        _report.AddSection(noB_SectionChildCareProviderRefereneNumber)

                    End If

                    ' The address is taken from the single full-address field, shown as one
                    ' paragraph.
                    If taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERFULLADDRESS) IsNot Nothing Then
                        Dim noB_SectionChildCareProviderBusinessAddress As New NonBreakingTextSection(_report.PageType)

                        noB_SectionChildCareProviderBusinessAddress.AddParagraph(Helpers.CaptionHelper.GetScreenControlCaption(50048, _clientID, _taxReturnTypeID, _taxYear, _inclSpouse_IsYes, _workflowTypeID))

                        noB_SectionChildCareProviderBusinessAddress.AddParagraph(taxDependentProvider.Data.Rows(0).Field(Of String)(DAL.Silos.TaxDependentProvider.Fields.PROVIDERFULLADDRESS), True)

                        _report.AddSection(noB_SectionChildCareProviderBusinessAddress)

                    End If

                    ' A one-unit spacer follows every provider that has an ID, whichever of its
                    ' optional sections were written.
                    _report.AddVerticalSpacerSection(1)

                    ' The separator goes between providers, not after the last one. With three
                    ' listed rows, lines follow the first and second only. The last-row test works
                    ' on the list row, so a skipped final row with no ID can leave a trailing
                    ' line.
                    If Helpers.GeneralHelpers.IsNotLast(row) Then
                        _report.AddVerticalLineSection()
                    End If

                End If
            Next

        End If

    End Sub

#End Region

End Class

End Namespace
