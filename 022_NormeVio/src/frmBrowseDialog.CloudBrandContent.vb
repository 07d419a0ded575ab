Imports IXRARIX.CloudServices
Imports IXRARIX.CloudServices.VisualPublicProdData

Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

#Region "Cloud...code for get ops currently using the original synchronous methods, and calls here reference the 'xxAsync' methods which are just async versions, instead of 'xxItemAsync' methods - which was calling the web service with a 'ItemAsync' method - and mucking about with async methods in the .VB app code, rather than the WS async methods in the re-generated proxy code was not working out very well, so going back to sync methods with proxy backend."

    Private Async Function GetBrandProdsAsync(brandKey As String) As Task(Of VisualPublicProdData.ArrayOfBrandItem)

        Dim wsBrandProdResponse = Await cloudClient.wsClient.GetBrandsAsync(brandKey)
        Return wsBrandProdResponse.Body.GetBrandsResult

    End Function

    ''' <summary>
    ''' Setup a brand's content, including LTI and atlas image galleries, and a preview for 1st item, for Cloud-based product search results. Binds to brand, webpage, and product nodes in the tree list
    ''' </summary>
    ''' <param name="selNode">Brand contextnode that was selected in the tree view</param>
    ''' <remarks></remarks>
    Public Async Sub SetBrandContent_Cloud(selNode As DevComponents.AdvTree.Node)

        Dim doProductPreview As Boolean
        Dim selItemBrand As VisualPublicProdData.brandItem

        Label3.Text = ""
        'clear out assoc data so don;t try to load it again for gal previews
        Me.otManager.ShowAll(False)
        ' A first child whose text contains "Load" is a placeholder for a brand not fetched yet.
        ' Any other children mean the structure is already in the tree, so only the gallery and
        ' preview are refreshed.
        If selNode.Nodes.Count > 0 AndAlso selNode.Nodes(0).Text.Contains("Load") Then
            'wait till we load up the webpages before loading the brand content!
        Else
            'setup brand content
            SetBrandGallery(selNode)
            'setup first image file and LTI type preview
            SetCloudPreview(CType(selNode.Tag, VisualPublicProdData.brandItem), -1, Nothing)
            Return
        End If

        Cursor = Cursors.WaitCursor
        'tag the brand structure load event, so it doesn't re-set the brand content - will do it at the end when refreshed, so avoid duplicate call
        isFirstBrandLoad = True

        selNode.Expand()
        Dim isCaptionSet As Boolean = False
        doProductPreview = True
        selItemBrand = selNode.Tag

        'retrieve and setup brand structure from the web service client
        Dim brandStructure As VisualPublicProdData.brandWithWebpages = Nothing
        UISetBrowseCaption("Loading brand structure...")
        UICaptionProgress(True)

        ' As an Async Sub this returns to its caller at the first Await, before the tree is
        ' filled. Continuations resume on the UI thread through the Windows Forms synchronization
        ' context, so the tree and cursor can be touched directly after each Await.
        Try

            '*** asnc request
            brandStructure = Await GetBrandWithWebpagesAsync(selItemBrand.Acronym)

            UISetBrowseCaption("Loading brand resources....")
            'need to be on the UI thread for this to work successfully for the gal thumb view!
            AdvTree1.BeginUpdate()

            ' Removes the placeholder before the real group, type and page nodes go in.
            selNode.Nodes.Clear()

            'need to see if has multiple product groups and create nodes as applicable
            For Each pgrp As VisualPublicProdData.productGroup In brandStructure.ProductGroups

                Dim pgNode As New DevComponents.AdvTree.Node(pgrp.GroupName)
                ' Product group nodes are shown only when the brand has more than one group and
                ' the group has a name. Otherwise product type nodes hang directly under the brand
                ' node.
                Dim usePG As Boolean = (brandStructure.ProductGroups.Count > 1)
                If String.IsNullOrEmpty(pgrp.GroupName) Then usePG = False
                If usePG Then
                    pgNode.Tag = "prodgroup"
                    pgNode.Image = selNode.Image
                    pgNode.ImageExpanded = selNode.ImageExpanded
                    selNode.Nodes.Add(pgNode)
                End If

                'create node for product type
                For Each prodTyp As VisualPublicProdData.productType In pgrp.ProductTypes

                    Dim ptNode As New DevComponents.AdvTree.Node(prodTyp.ProductType)
                    ptNode.Tag = "prodtype"
                    ptNode.Image = selNode.Image
                    ptNode.ImageExpanded = selNode.ImageExpanded
                    Dim isChildProdTyp As Boolean = False

                    'create node for each webpage in content under this product type
                    For Each wpg As VisualPublicProdData.webPageItem In prodTyp.WebpageList
                        ' Pages with no photometry get no node at all.
                        If wpg.PhotometryCount > 0 Then
                            Dim wpNode As New DevComponents.AdvTree.Node(wpg.WebpageName)
                            wpNode.Tag = wpg
                            wpNode.Image = My.Resources.folder_horizontal
                            wpNode.ImageExpanded = My.Resources.folder_horizontal_open
                            '*** product type has a webpage in the brand set by the same name - add it as child node under the typeh
                            If prodTyp.ProductType = wpg.WebpageName And pgrp.ProductTypes.Count < 2 Then
                                'need to see if one way or another, if its at the top of the brand, or under a pg or pt - try to add at bottom (to it's right most side, at the time. Looks better) without duplicating weselect it.....
                            End If
                            If isChildProdTyp Then
                                If pgNode.Text = wpNode.Text Then
                                    selNode.Nodes.Add(wpNode)
                                Else
                                    pgNode.Nodes.Add(wpNode)
                                End If
                            Else
                                If pgrp.ProductTypes.Count > 0 Then
                                    ptNode.Nodes.Add(wpNode)
                                Else
                                    selNode.Nodes.Add(wpNode)
                                End If
                            End If
                            'setup to select the last product group/tpe+wpg work with if the brand is re-selected
                            If isFirstBrandLoad AndAlso wpg.WebpageName = Settings.Items.LastWebpage Then
                                ptNode.Expand()
                                wpNode.Expand()
                                pgNode.Expand()
                                AdvTree1.SelectedNode = wpNode
                                wpNode.EnsureVisible()
                                lastNode = wpNode
                                isCaptionSet = True
                            End If
                        End If
                    Next
                    ' Product types with no qualifying pages are left out of the tree.
                    If ptNode.Nodes.Count > 0 And isChildProdTyp = False Then
                        If usePG = True Then
                            pgNode.Nodes.Add(ptNode)
                        Else
                            selNode.Nodes.Add(ptNode)
                        End If
                    End If
                Next
            Next

            ' Cursor and update state are restored before the image request, so the tree stays
            ' usable while images load.
            AdvTree1.EndUpdate()
            Cursor = Cursors.Default

            'setup brand and product group images 
            Dim prodImageRes As VisualPublicProdData.ArrayOfImageItem = Await GetBrandImagesAsync(selItemBrand.Acronym)
            AddImageToNode(selNode, prodImageRes)

        Catch ex As Exception
            ' The error is reported and swallowed. If the structure request failed, brandStructure
            ' stays Nothing and the preview below is skipped. If only the image request failed,
            ' the built tree and preview remain.
            connManager.SetConnectionError("brand structure", "", ex)
        End Try

        ' Runs on both paths, so a failure after BeginUpdate still releases the suspended tree.
        AdvTree1.EndUpdate()

        'highlight brand node - caught in collpase event
        selNode.Expand()

        ' When the last used page was reselected, its caption is kept instead of the brand name.
        If isCaptionSet = False Then UISetBrowseCaption(selNode.Text)

        'setup brand level item preview for 1st brand & webpage in the catalog
        If doProductPreview And Not IsNothing(brandStructure) Then
            SetCloudPreview(brandStructure, -1, Nothing)
            ' The brand gallery is only set when no saved page was reselected.
            If isCaptionSet = False Then SetBrandGallery(selNode)
        End If

        UpdateStatusMessage("")

        isFirstBrandLoad = False

        'reset our flag
        isFirstBrandLoad = False
        ' Always reached because the Catch swallows errors, so the wait cursor never stays on.
        Cursor = Cursors.Default

    End Sub

#End Region

    Private Async Function GetBrandWithWebpagesAsync(brandAcronym As String) As Task(Of VisualPublicProdData.brandWithWebpages)

        Dim brandWpgResponse = Await cloudClient.wsClient.GetBrandWithWebpagesAsync(brandAcronym, "", "", cloudClient.APPKEY)
        Return brandWpgResponse.Body.GetBrandWithWebpagesResult

    End Function

    Private Async Function GetBrandImagesAsync(brandAcronym As String) As Task(Of VisualPublicProdData.ArrayOfImageItem)

        Dim imagesResponse = Await cloudClient.wsClient.GetProductImagesAsync(brandAcronym, Nothing, galleryThumbNailSize, cloudClient.APPKEY)
        Return imagesResponse.Body.GetProductImagesResult

    End Function

    Private Async Function GetSearchWebpagesAsync(search As String) As Task(Of VisualPublicProdData.ArrayOfWebPageItem)

        Dim searchResponse = Await cloudClient.wsClient.SearchWebpagesAsync("", Nothing, search, 3000, cloudClient.APPKEY)
        Return searchResponse.Body.SearchWebpagesResult

    End Function

    Private Async Function GetWebpageImageAsync(wpID As Integer) As Task(Of Byte())

        Dim resp = Await cloudClient.wsClient.GetProductImageAsync(0, wpID, galleryThumbNailSize, cloudClient.APPKEY)
        Return resp.Body.GetProductImageResult
    End Function


End Class
