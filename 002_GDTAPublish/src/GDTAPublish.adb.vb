' Initializes the shared libraries and message database once, then writes readable dumps of a
' serialized ticket catalogue into a log file. Both print methods take a GTicketCatalogue and a
' GContractor and deserialize their string fields into Catalog and Contractor objects. They then
' reset catalogue.txt under the local Log\DTA folder and append text to it.
' PrintDetailledCatalogue indexes time ranges, price categories and price lists by id, then walks
' each product's price groups to list prices, calculation rules, attributes and linked products.
' PrintObjectInLanguage lists every localized name and description. The GGlobal module holds the
' global instances, message codes and helpers that record errors or warnings on the shared
' GB.Error object and trace them.
Imports GDTAPublish.GDTACommon
Imports GDta
Imports GData.GDeclaration
Imports GData
Imports GBasic

Public Class GGDTAPublish

    ''' <summary>
    ''' Message store filled by Init from the GMGDTAPublish database; GetPublishMessage reads from
    ''' it, so message texts resolve only after Init has loaded it successfully.
    ''' </summary>
    Public Shared MMessage As GMMessage = New GMMessage

    ''' <summary>
    ''' When GGlobal.InitOK is already True nothing runs and True is returned. Otherwise each step
    ''' runs only if the previous one succeeded, so the first failing step's False is returned and
    ''' the later steps are skipped.
    ''' </summary>
    Public Shared Function Init() As Boolean
        Dim res As Boolean = True

        If Not GGlobal.InitOK Then

            ' init all
            res = GBasicGBGlobal_definst.GB.Init(True)
            ' GB is initialized first because the steps below, including the message path built
            ' from GB.G7Path, rely on it.
            If res Then res = GDataGDGlobal_definst.GD.Init
            If res Then res = GSDControlGSDGlobal_definst.GGSDC.Init
            If res Then res = GGDta.Init

            ' Lors de l'init on teste si les textes apparaissent dans gmmessage soit en FR soit en EN soit l'initialisation échoue
            If res Then
                Dim test = "Message\GMGDTAPublish.mdb"
                ' The full path is GB.G7Path followed by "\Message\GMGDTAPublish.mdb"; a False
                ' result leaves res False for the caller.
                res = MMessage.Init(GBasicGBGlobal_definst.GB.G7Path + "\" + test)
                If Not res Then
                    ' The failure is reported through GB.ErrorInitMessage with the generic
                    ' init-failed text suffixed by " GDTAPublish", plus the class and current
                    ' method names.
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.EMessageInitFailed) + " GDTAPublish", "GGDTAPublish", System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
            End If
        End If


        Return res
    End Function

    ''' <summary>
    ''' This function is used to clean the code, i.e. to delete the special code used to create product variant or other 
    ''' when a ticket is publish more than once.
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CleanCode(ByVal Id As String) As String
        ' An id without a hyphen is returned unchanged; otherwise the second hyphen-separated
        ' segment is returned, so "V1-SKI-2" gives "SKI" and "SKI-" gives an empty string.
        If Id.IndexOf("-"c) < 0 Then Return (Id)
        Return Id.Split("-"c)(1)
    End Function

    Private Shared Function MakeG7Code(ProductID As String, CustomerId As String) As String
        ' The printed code depends only on ProductID, so a product id "V1-SKI" appears in the log
        ' as "SKI".
        Return CleanCode(ProductID)
    End Function

    ''' <summary>
    ''' Returns False when the catalogue text is empty (after recording an interm_error) or when
    ''' either deserialization fails, and True once every product has been written. The log is reset
    ''' first, so the file holds only this call's dump.
    ''' </summary>
    Public Shared Function PrintDetailledCatalogue(ByVal ticketCatalogue As GTicketCatalogue, Contractor As GContractor) As Boolean

        'ton objet GTicketContractor  qui a été créé dans la methode CreateTicketContractor de la classe GDTAC 
        'qui a été mis à jour par la methode UpdateTicketContractor de la classe GDTAC a un champs catalogue de type String qui contient le catalogue sérialisé

        ' 1 - récupérer l'objet catalogue 
        If ticketCatalogue.Catalogue.Value = "" Then
            ' The error Info carries "partner-contract" so the failing ticket catalogue can be
            ' identified.
            GBasicGBGlobal_definst.GB.Error.InitWithString("Catalogue not found",
                                                 GBasic.GDeclaration.EErrorLevel.interm_error,
                                                 "GGDTAPublish",
                                                 System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                 (ticketCatalogue.Partner_Code.Value + "-" + ticketCatalogue.Contract_Code.Value))
            Return False
        End If

        'créer l'objet catalogue désérialisé 
        Dim gdtaCatalog As New Catalog()
        ' deserialize fills gdtaCatalog and reports success; on failure the method returns without
        ' recording any error of its own.
        If Not Catalog.deserialize(ticketCatalogue.Catalogue.Value, gdtaCatalog) Then
            'Init avec infos renvoyé de la desérialisation 
            Return False
        End If

        'créer l'objet contractor désérialisé 
        Dim gdtaContractor As New GDTACommon.Contractor()
        ' The contractor comes from the separate GContractor record; its default calculation rule
        ' is used below when a product has no setting for a price group.
        If Not GDTACommon.Contractor.deserialize(Contractor.Contractor.Value, gdtaContractor) Then
            'Init avec infos renvoyé de la desérialisation 
            Return False
        End If

        ' 4 - créer le fichier log 
        Dim logFile As New GLogFile()
        ' Same file path that PrintObjectInLanguage writes to, and both reset it before writing.
        logFile.Init(GBasicGBGlobal_definst.GB.GLocalPath + "\Log\" + "DTA\" + "catalogue.txt")
        logFile.Reset()
        Dim line As String
        ' Header line: contractor name in the current application language, mapped through
        ' GetDTALanguageCode (which falls back to en), then partner and contract codes. The name
        ' is empty when no text exists in that language.
        line = getLocalizedItemBylanguage(gdtaContractor.ContractorName, GetDTALanguageCode(GDataGDGlobal_definst.GD.GetLanguageFromString(GBasicGBGlobal_definst.GB.Language)))
        line = line + " " + ticketCatalogue.Partner_Code.Value + " " + ticketCatalogue.Contract_Code.Value
        logFile.Log(line)
        logFile.Log("")

        'Look for sale profile name
        Dim contract As New GDta.GContract
        ' The contract is looked up by company code and contract code; the sale profile line is
        ' written only when it is found.
        If contract.Find(ticketCatalogue.Contract_CompanyCode, ticketCatalogue.Contract_Code) Then
            logFile.Log("Based on sale profile : " & contract.CashDeskModelCode.Value)
            logFile.Log("")
        End If

        If gdtaCatalog Is Nothing Then Return False

        'on parcout toutes les listes 
        'pour chaque tarif 
        'chercher la liste des produits 

        Dim timeRanges As New Collection
        ' Only TimeRange periods are indexed, keyed by Id; other period kinds are absent, so
        ' prices using them print "Time period not found". A duplicate id makes Collection.Add
        ' throw, which aborts the whole method.
        If gdtaCatalog.TimePeriods IsNot Nothing Then
            For Each period As TimePeriod In gdtaCatalog.TimePeriods
                If TypeOf period Is TimeRange Then
                    timeRanges.Add(period, period.Id)
                End If
            Next
        End If

        ' Price categories keyed by Id for header names; a duplicate id throws the same way.
        Dim priceGroups As New Collection
        If gdtaCatalog.PriceCategories IsNot Nothing Then
            For Each priceCategory As Category In gdtaCatalog.PriceCategories
                priceGroups.Add(priceCategory, priceCategory.Id)
            Next
        End If

        Dim consumerCategories As New Collection
        If gdtaCatalog.ConsumerCategories IsNot Nothing Then
            For Each consumerCategory As Category In gdtaCatalog.ConsumerCategories
                consumerCategories.Add(consumerCategory, consumerCategory.Id)
            Next
        End If

        ' Indexer assignment instead of Add: a later price list with the same Id silently replaces
        ' the earlier one.
        Dim pricelists = New Dictionary(Of String, PriceList)
        For Each list As PriceList In gdtaCatalog.PriceLists
            pricelists(list.Id) = list
        Next


        'Pour chaque produit 
        For Each catalogProduct As Product In gdtaCatalog.Products

            'initialiser la listes des détails de calcul
            'établire la liste des tarifs 
            Dim pricegroupsForPrice As New SortedList(Of String, String)
            ' SortedList keeps the product's price groups in key order for printing; the same id
            ' listed twice makes Add throw.
            If catalogProduct.PriceCategoryIds IsNot Nothing Then
                For Each priceGroupId As String In catalogProduct.PriceCategoryIds
                    pricegroupsForPrice.Add(priceGroupId, priceGroupId)
                Next
            End If

            'initialiser la listes des prix 
            Dim prices As New SortedList(Of String, PriceMap)
            Dim key As String
            If catalogProduct.PriceMaps IsNot Nothing Then
                For Each price As PriceMap In catalogProduct.PriceMaps
                    ' Key "priceCategory|consumerCategory" (e.g. "ADULT|STD") sorts price maps by
                    ' price category then consumer category; a repeated pair throws on Add.
                    key = price.PriceCategoryId + "|" + price.ConsumerCategoryId
                    prices.Add(key, price)
                Next
            End If

            Dim calculationsetting As New Microsoft.VisualBasic.Collection
            If catalogProduct.CalculationSettings IsNot Nothing Then
                For Each setting As CalculationSetting In catalogProduct.CalculationSettings
                    ' Settings keyed by price category id, so each group has at most one rule; a
                    ' second setting for the same group throws.
                    calculationsetting.Add(setting, setting.PriceCategoryId)
                Next
            End If

            'Afficher les infos produits
            Dim productInfo As String
            productInfo = vbTab + getLocalizedItemBylanguage(catalogProduct.Name, GetDTALanguageCode(GDataGDGlobal_definst.GD.GetLanguageFromString(GBasicGBGlobal_definst.GB.Language)))
            ' Product line looks like a tab, the localized name, then the cleaned code in
            ' parentheses, e.g. "Day pass (SKI)".
            productInfo = productInfo + " (" + MakeG7Code(catalogProduct.Id, "") + ")"
            logFile.Log(productInfo)

            If catalogProduct.IsAdditionalProductOnly Then
                productInfo = vbTab + " ADDITIONAL PRODUCT ONLY"
                logFile.Log(productInfo)
            End If

            ' TypeOf is checked before DirectCast, so only ticket products can print the depot
            ' flag.
            If TypeOf catalogProduct Is TicketProduct AndAlso DirectCast(catalogProduct, TicketProduct).DepotPossible = True Then
                productInfo = vbTab + " DEPOT ALLOWED"
                logFile.Log(productInfo)
            End If

            ' Everything below is printed once per price group, in the sorted order built above.
            For Each priceGroupId As KeyValuePair(Of String, String) In pricegroupsForPrice

                Dim status As String

                Dim currentGroup As Category
                ' A group id missing from the catalogue's price categories still prints, but with
                ' no name or code, only the indentation followed by the rule.
                If priceGroups.Contains(priceGroupId.Value) Then
                    currentGroup = priceGroups(priceGroupId.Value)
                    productInfo = vbTab + vbTab + getLocalizedItemBylanguage(currentGroup.Name, GetDTALanguageCode(GDataGDGlobal_definst.GD.GetLanguageFromString(GBasicGBGlobal_definst.GB.Language)))
                    productInfo = productInfo + " (" + CleanCode(currentGroup.Id) + ")"
                Else
                    productInfo = vbTab + vbTab
                End If

                If calculationsetting.Contains(priceGroupId.Value) Then
                    ' If the cast or reading the rule fails, the contractor's default rule is
                    ' printed instead of aborting the dump.
                    Try
                        status = DirectCast(calculationsetting(priceGroupId.Value), CalculationSetting).CalculationRule.ToString()
                    Catch ex As Exception
                        status = gdtaContractor.DefaultCalculationRule.ToString()
                    End Try
                Else
                    status = gdtaContractor.DefaultCalculationRule.ToString()
                End If
                productInfo = productInfo + " " + status


                ' Ensures the group header is written once, and only when the group has at least
                ' one price map; groups without price maps get no header, but the contact,
                ' attribute and linked-product lines below still print.
                Dim tobelogged As Boolean = True

                For Each priceEntry As KeyValuePair(Of String, PriceMap) In prices

                    ' Every price map of this group is printed, one per consumer category, so the
                    ' same price list can be listed several times under one group.
                    If priceEntry.Value.PriceCategoryId = priceGroupId.Value Then

                        'log the price goup name first
                        If tobelogged Then
                            logFile.Log(productInfo)
                            tobelogged = False
                        End If

                        'print all prices associated to that price group
                        For Each priceListId As String In priceEntry.Value.PriceListId
                            ' Each price list id referenced by the map is printed item by item
                            ' when known, or as a "Price not found" line when not.
                            If pricelists.ContainsKey(priceListId) Then

                                For Each item As PriceListItem In pricelists(priceListId).PriceListItem
                                    If timeRanges.Contains(item.TimePeriodId) Then

                                        Dim start As DateTime = DirectCast(timeRanges(item.TimePeriodId), TimeRange).Start
                                        Dim [end] As DateTime = DirectCast(timeRanges(item.TimePeriodId), TimeRange).[End]
                                        ' Start and end whose Kind is Unspecified or Utc are
                                        ' treated as UTC and converted to local time, while Local
                                        ' values are kept; a UTC start of 08:00 prints as 09:00 on
                                        ' a machine at UTC+1.
                                        If start.Kind <> DateTimeKind.Local Then
                                            start = DateTime.SpecifyKind(start, DateTimeKind.Utc)
                                            start = start.ToLocalTime()
                                        End If
                                        If [end].Kind <> DateTimeKind.Local Then
                                            [end] = DateTime.SpecifyKind([end], DateTimeKind.Utc)
                                            [end] = [end].ToLocalTime()
                                        End If

                                        ' Line format is "[start date start time]  [end date end
                                        ' time] price"; the end uses ToLongTimeString, so it shows
                                        ' seconds while the start does not.
                                        productInfo = vbTab + vbTab + vbTab _
                                            + "[" + start.ToShortDateString()
                                        productInfo = productInfo + " " + start.ToShortTimeString()
                                        productInfo = productInfo + "]  [" + [end].ToShortDateString()
                                        productInfo = productInfo + " " + [end].ToLongTimeString()
                                    Else
                                        ' An unknown period still prints the item's price, after
                                        ' "[Time period not found (id)".
                                        productInfo = vbTab + vbTab + vbTab _
                                        + "[Time period not found (" + item.TimePeriodId + ")"
                                    End If

                                    ' Closes the bracket and appends the unit price formatted by
                                    ' the main currency.
                                    productInfo = productInfo + "] " + GDataGDGlobal_definst.GD.MainCurrency.FormatCurr(item.UnitPrice.Amount)
                                    logFile.Log(productInfo)
                                Next
                            Else
                                productInfo = vbTab + vbTab + vbTab + "Price not found (" + priceListId + ")"
                                logFile.Log(productInfo)

                            End If


                        Next

                    End If
                Next

                ' Written inside the price-group loop, so a product requiring contact repeats this
                ' line under every price group.
                If TypeOf catalogProduct Is TicketProduct AndAlso DirectCast(catalogProduct, TicketProduct).ContactRequired Then
                    productInfo = vbTab + vbTab + vbTab + " CONTACT REQUIRED"
                    logFile.Log(productInfo)
                End If

                If catalogProduct.Attributes IsNot Nothing Then
                    For Each attributeItem As AttributeMapItem In catalogProduct.Attributes
                        ' Only attributes keyed to this price group, of category Any and variable,
                        ' are listed; And (not AndAlso) means both attribute tests are always
                        ' evaluated.
                        If attributeItem.Key.PriceCategoryId = priceGroupId.Value AndAlso (attributeItem.Value.Attribute.Category = AttributeCategoryEnum.Any And attributeItem.Value.Attribute.IsVariable) Then
                            productInfo = vbTab + vbTab + vbTab + " ATTRIBUTE : " + CleanCode(attributeItem.Value.Attribute.Key)
                            logFile.Log(productInfo)
                        End If
                    Next
                End If

                ' Linked products exist only on merchandize products and are filtered to the
                ' current price group.
                If TypeOf catalogProduct Is MerchandizeProduct Then
                    Dim merchandize As MerchandizeProduct = DirectCast(catalogProduct, MerchandizeProduct)
                    If merchandize.AdditionalProductItems IsNot Nothing AndAlso merchandize.AdditionalProductItems.Length > 0 Then
                        For Each linkedItem As AdditionalProductItemMapItem In DirectCast(catalogProduct, MerchandizeProduct).AdditionalProductItems
                            If linkedItem.Key.PriceCategoryId = priceGroupId.Value Then
                                productInfo = vbTab + vbTab + vbTab + " LINKED PRODUCT"
                                ' Mandatory and Optional get their own label; any other usage type
                                ' is printed as RECOMMENDED.
                                If linkedItem.Value.AdditionalProductItem.UsageType = AdditionalProductUsageEnum.Mandatory Then
                                    productInfo += " MANDATORY   : "
                                ElseIf linkedItem.Value.AdditionalProductItem.UsageType = AdditionalProductUsageEnum.[Optional] Then
                                    productInfo += " OPTIONAL    : "
                                Else
                                    productInfo += " RECOMMENDED : "
                                End If
                                productInfo += CleanCode(linkedItem.Value.AdditionalProductItem.ProductId)
                                ' Final form is "LINKED PRODUCT MANDATORY   : CODE  *  quantity",
                                ' with the product code cleaned like the product ids.
                                productInfo = productInfo + "  *  " + linkedItem.Value.AdditionalProductItem.Quantity.ToString()
                                logFile.Log(productInfo)
                            End If
                        Next
                    End If
                End If

            Next

            ' Blank line separates one product's block from the next.
            logFile.Log("")

        Next

        Return True

    End Function


    ''' <summary>
    ''' Same preconditions and False results as PrintDetailledCatalogue, but dumps every localized
    ''' text of the contractor, categories, products and attribute types as "languageCode : text",
    ''' regardless of the current language.
    ''' </summary>
    Public Shared Function PrintObjectInLanguage(ByVal ticketCatalogue As GTicketCatalogue, Contractor As GContractor) As Boolean

        'ton objet GTicketContractor  qui a été créé dans la methode CreateTicketContractor de la classe GDTAC 
        'qui a été mis à jour par la methode UpdateTicketContractor de la classe GDTAC a un champs catalogue de type String qui contient le catalogue sérialisé

        ' 1 - récupérer l'objet catalogue 
        If ticketCatalogue.Catalogue.Value = "" Then
            GBasicGBGlobal_definst.GB.Error.InitWithString("Catalogue not found",
                                                 GBasic.GDeclaration.EErrorLevel.interm_error,
                                                 "GGDTAPublish",
                                                 System.Reflection.MethodBase.GetCurrentMethod.Name,
                                                 (ticketCatalogue.Partner_Code.Value + "-" + ticketCatalogue.Contract_Code.Value))
            Return False
        End If

        'créer l'objet catalogue désérialisé 
        Dim gdtaCatalog As New Catalog()
        If Not Catalog.deserialize(ticketCatalogue.Catalogue.Value, gdtaCatalog) Then
            'Init avec infos renvoyé de la desérialisation 
            Return False
        End If

        'créer l'objet contractor désérialisé 
        Dim gdtaContractor As New GDTACommon.Contractor()
        If Not GDTACommon.Contractor.deserialize(Contractor.Contractor.Value, gdtaContractor) Then
            'Init avec infos renvoyé de la desérialisation 
            Return False
        End If

        ' 4 - créer le fichier log 
        Dim logFile As New GLogFile()
        ' Writes to the same catalogue.txt as the detailed print, after resetting it.
        logFile.Init(GBasicGBGlobal_definst.GB.GLocalPath + "\" + "Log\DTA\" + "catalogue.txt")
        logFile.Reset()
        Dim line As String

        ' Each section is built as one multi-line string with CR LF pairs and written in a single
        ' Log call, followed by a blank line.
        line = "Contractor : " + vbCr + vbLf + "Name :" + vbCr + vbLf
        For Each l As LocalizedText In gdtaContractor.ContractorName()
            line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
        Next
        ' The description block is added only when at least one description text exists; names are
        ' always listed.
        If gdtaContractor.ContractorDescription IsNot Nothing AndAlso gdtaContractor.ContractorDescription.Length > 0 Then
            line = line + "Description : " + vbCr + vbLf
            For Each l As LocalizedText In gdtaContractor.ContractorDescription
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
        End If

        logFile.Log(line)
        logFile.Log("")

        line = "Price Categories " + vbCr + vbLf
        ' Each category prints "Name : id", its localized names, then its descriptions when
        ' present; the consumer, product and validity sections below repeat this layout.
        For Each cat As Category In gdtaCatalog.PriceCategories
            line = line + "Name : " + cat.Id + vbCr + vbLf
            For Each l As LocalizedText In cat.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If cat.Description IsNot Nothing AndAlso cat.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In cat.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")

        line = "Consumer Categories " + vbCr + vbLf
        For Each cat As Category In gdtaCatalog.ConsumerCategories
            line = line + "Name : " + cat.Id + vbCr + vbLf
            For Each l As LocalizedText In cat.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If cat.Description IsNot Nothing AndAlso cat.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In cat.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")

        line = "Product Categories " + vbCr + vbLf
        For Each cat As Category In gdtaCatalog.ProductCategories
            line = line + "Name : " + cat.Id + vbCr + vbLf
            For Each l As LocalizedText In cat.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If cat.Description IsNot Nothing AndAlso cat.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In cat.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")

        line = "Validity Categories " + vbCr + vbLf
        For Each cat As Category In gdtaCatalog.ValidityCategories
            line = line + "Name : " + cat.Id + vbCr + vbLf
            For Each l As LocalizedText In cat.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If cat.Description IsNot Nothing AndAlso cat.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In cat.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")

        line = "Products " + vbCr + vbLf
        ' Products use the same id, name and description layout as the categories.
        For Each cat As Product In gdtaCatalog.Products
            line = line + "Name : " + cat.Id + vbCr + vbLf
            For Each l As LocalizedText In cat.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If cat.Description IsNot Nothing AndAlso cat.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In cat.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")


        line = "Attributes " + vbCr + vbLf
        ' Attribute types are listed with the same layout, keyed by their own Id.
        For Each att As AttributeType In gdtaCatalog.AttributeTypes
            line = line + "Name : " + att.Id + vbCr + vbLf
            For Each l As LocalizedText In att.Name
                line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
            Next
            If att.Description IsNot Nothing AndAlso att.Description.Length > 0 Then
                line = line + "Description : " + vbCr + vbLf
                For Each l As LocalizedText In att.Description
                    line = line + l.LanguageCode.ToString() + " : " + l.Text + vbCr + vbLf
                Next
            End If
        Next
        logFile.Log(line)
        logFile.Log("")

        ' The result is set through the function name, so True is returned once every section has
        ' been logged.
        PrintObjectInLanguage = True

    End Function

    ''' <summary>
    ''' get the text from a localized text array and a given language code
    ''' returns an empty string when the language is not found
    ''' </summary>
    ''' <param name="col"></param>
    ''' <param name="lang"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function getLocalizedItemBylanguage(ByVal col As LocalizedText(), ByVal lang As LanguageCodeEnum) As String
        ' The first entry whose language matches is returned; when none matches the result is an
        ' empty string, which the callers print as is.
        For Each it As LocalizedText In col
            If it.LanguageCode = lang Then
                Return it.Text
            End If
        Next

        Return ""
    End Function
End Class

''' <summary>
''' Module-wide state shared by the class above: the init flag, the library global instances,
''' message codes and the error and warning helpers.
''' </summary>
Module GGlobal

    ''' <summary>
    ''' Checked by GGDTAPublish.Init; while False, Init runs its full chain.
    ''' </summary>
    Friend InitOK As Boolean


    ''' <summary>
    ''' Instances reached through their GB, GD and GGSDC members by Init, the print methods and the
    ''' error helpers.
    ''' </summary>
    Friend GBasicGBGlobal_definst As New GBasic.GBGlobal
    Friend GDataGDGlobal_definst As New GData.GDGlobal
    Friend GSDControlGSDGlobal_definst As New GSDControl.GSDGlobal

    ''' <summary>
    ''' Message domains for the message store; GetPublishMessage always reads from EError.
    ''' </summary>
    Friend Enum EPublishDomain
        EError = 1
        EWarning = 2
        ELogMaker = 3
        EValidityType = 4
    End Enum

    Friend Enum EProductObjectType ' Cf GDTADEclaration dans GData
        Merchandize = 0
        TicketProduct = 1
    End Enum

    ''' <summary>
    ''' Message numbers passed to the message store as Short codes in the EError domain.
    ''' </summary>
    Friend Enum EPublishMessages
        ETicketNotEncodable = 3
        ENoTaxFoundForTicket = 4
        ENoPublishableProduct = 5
        ENoPublishablePriceGroup = 6
        EContractNotFound = 7
        EMissingCurrencyCodeIso = 8
        ELocalizedLabelNotFound = 9
        ENoTaxPeriodFound = 10
        ENoPublishableLanguage = 11
        ENoPublishableChipType = 12
        ENoPublishablePrice = 13
        EOptionalLinkedTicketMoreInfoNotManaged = 14
        EInconsistentDurationData = 15
        EManualPriceModeNotManaged = 16
        ESerializationError = 17
        ETicketTaxDoNotMatchProductTax = 18
        EFreeLinkedTicketNotManaged = 19
        ENoPrintingFormat = 20
        ETextFieldNotManaged = 21
        EACConnectionFailed = 22
        ENoLayoutSize = 23
        EDefLanguageNotPublished = 24
        ETicketDepotDoNotMatchProductDepot = 25
        ENotConstantObjectType = 26
        ETicketB2CRequiredDoNotMatchProduct = 27
        EMoreInfoTypeNotManaged = 28
        ETooMuchDeposit = 29
        EDepositNotFoundForAllPriceGroups = 30
        EDataIsUnknowOrEmpty = 31
        ETicketValidityCalendarDoNotMatchProduct = 32
        EValidityCalendarTooComplex = 33
        EInconstantTicketPrintableValue = 34
        EInconstantTicketCodingValue = 35
        EPeriodTooShort = 36
    End Enum

    ''' <summary>
    ''' Resolves the code to its text through GetPublishMessage, then records it with the string
    ''' overload.
    ''' </summary>
    Friend Sub InitError(ByVal errNum As EPublishMessages, ByVal Info As String, ByVal className As String, Optional ByVal methodName As String = "")

        InitError(GetPublishMessage(errNum), Info, className, methodName)

    End Sub

    ''' <summary>
    ''' Fills the shared GB.Error at error level with class, method and info, then traces "message;
    ''' Info=[info]" at Error level. Clearing LError only drops the local reference; the shared
    ''' error object keeps the values.
    ''' </summary>
    Friend Sub InitError(ByVal message As String, ByVal Info As String, ByVal className As String, Optional ByVal methodName As String = "")
        Dim LError As GBasic.GError

        LError = GBasicGBGlobal_definst.GB.Error
        LError.InitWithString(message,
                              GBasic.GDeclaration.EErrorLevel.error,
                              className,
                              methodName,
                              Info)

        MLog.Log(GBasicCS.TraceLevel.Error, String.Format("{0}; Info=[{1}]", LError.message.Message, LError.Info))
        LError = Nothing
    End Sub

    ''' <summary>
    ''' Unlike InitError, records at interm_error level with empty class and method names but passes
    ''' the numeric message code, then traces at Warning level.
    ''' </summary>
    Friend Sub InitWarning(ByVal errNum As EPublishMessages, ByVal Info As String, ByVal className As String, Optional ByVal methodName As String = "")
        Dim LError As GBasic.GError

        LError = GBasicGBGlobal_definst.GB.Error
        LError.InitWithString(GetPublishMessage(errNum), _
                              GBasic.GDeclaration.EErrorLevel.interm_error, _
                              "", _
                              "", _
                              Info, "", CInt(errNum), "")
        MLog.Log(GBasicCS.TraceLevel.Warning, String.Format("{0}; Info=[{1}]", LError.message.Message, LError.Info))
        LError = Nothing
    End Sub

    Private Function GetPublishMessage(ByVal Code As EPublishMessages) As String
        ' Message text comes from MMessage, so it depends on Init having loaded the message
        ' database.
        Return GGDTAPublish.MMessage.FindMessage(CInt(EPublishDomain.EError), CShort(Code))

    End Function


    ''' <summary>
    ''' Matches the language enum by member name, ignoring case. A name with no matching
    ''' LanguageCodeEnum member makes Enum.Parse throw and the catch returns en. An undefined
    ''' numeric value is passed as its number text, which Enum.Parse accepts as a number.
    ''' </summary>
    Friend Function GetDTALanguageCode(ByVal g7LanguageCode As GData.GDeclaration.EListLanguage) As GDTACommon.LanguageCodeEnum
        Try
            Return CType([Enum].Parse(GetType(GDTACommon.LanguageCodeEnum), g7LanguageCode.ToString(), True), GDTACommon.LanguageCodeEnum)
        Catch ex As Exception
            Return GDTACommon.LanguageCodeEnum.en
        End Try
    End Function

End Module
