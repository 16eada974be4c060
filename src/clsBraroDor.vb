' Converts a front-office request document into the back-office request format, sends it through
' the connector and converts the reply into a front-office response whose root is named after the
' interface. The four-argument RequesXmlTransformation is the full path: it records request status
' and the stored request and response through clsDBUpdate, builds a Request with a Header and a
' DataBlock, calls GetResponseFromFWByInterfaceName, and maps the reply in FWRespToIntegraRes. The
' two-argument overload only builds and returns the request. The interface mode integer selects
' the service and module ids, the response root name and which fields are copied back. Connector
' and mapping failures become a response with HostStatus F built by GenerateErrorXml.
Imports CommonLib.clsCommon
Imports CommonLib.clsRandom
Imports CommonLib.subsDatabase
Imports CommonLib.clsDBUpdate

Imports System.Xml
Imports DrarevanConnector.clsFWConnector
''' <summary>
''' Each public call reuses the instance fields, so the iTxnRefNum set by one four-argument call is
''' what the header of a later two-argument call carries. Two calls running at once on one instance
''' would overwrite each other's reference number and data-access objects.
''' </summary>
Public Class clsBraroDor
    ''' <summary>
    ''' Holds the stored-procedure text built by GetErrorDescByRespCode and is overwritten on every
    ''' lookup.
    ''' </summary>
    Private sql As String
    ''' <summary>
    ''' Replaced with a new NewDal on each error-description lookup rather than kept between calls.
    ''' </summary>
    Private objDal As CommonLib.NewDal
    ''' <summary>
    ''' Transaction reference written into the TxnRefNum header tag. Only the four-argument
    ''' RequesXmlTransformation sets it, to the request id, and it is 0 on a new instance.
    ''' </summary>
    Private iTxnRefNum As Integer
    ''' <summary>
    ''' Both RequesXmlTransformation overloads assign a new clsDBUpdate at their start, so each call
    ''' works with its own instance rather than this initial one.
    ''' </summary>
    Private objclsDBUpdate As CommonLib.clsDBUpdate = New CommonLib.clsDBUpdate()

    Public Enum DeploymentMode
        Stub = 0
        Testing = 1
        Production = 2
    End Enum
    ''' <summary>
    ''' Values are the interface modes callers pass as iInterface_Mode. FWRespToIntegraRes also
    ''' tests several of them, so renumbering an entry changes the response mapping as well as the
    ''' dispatch.
    ''' </summary>
    Public Enum Interface_Name
        OrderConfirmation = 51
        SubscriptionCashRealization = 52
        EODConfirmation = 53
        FundBlock = 54
        DividendReceivable = 55
        DividendSettlement = 56
        FundIncome = 57
        WHTDistribution = 58
        LedgerExport = 59
        MFDailyDividendAccrual = 60
        OthPrdSecurityCreation = 66
        OthPrdOrderConfirmation = 67
        OthPrdFundBlock = 68
        ValidateChequeNo = 69
        OthPrdCashSettlement = 70
        UITFUnitSettlement = 71
        UITFCashSettlement = 72
    End Enum
    ''' <summary>
    ''' Steps run in a fixed order: mark the request row, build the request, store a masked copy,
    ''' send and map the reply, then mark the row again and store the mapped reply. If an exception
    ''' escapes, the final status update and the response save are skipped. For example, a request
    ''' missing AppUserId or MachineIP makes the header builder throw.
    ''' </summary>
    Public Function RequesXmlTransformation(ByVal xmlDocIntegraRequest As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer) As XmlDocument
        'This function is use to transfrom Integra request XML document into FW Request Xml Document
        'This function call asyncronously  
        Try
            ' This new instance is used for all four database writes below.
            objclsDBUpdate = New CommonLib.clsDBUpdate
            ' Runs before any XML work, so the request row receives status 2 with the
            ' Request_ProcessTime argument even when the mode later proves invalid or building the
            ' request throws.
            objclsDBUpdate.UpdateRequestStatusByReqId(iRequest_Id, 2, "Request_ProcessTime")

            Dim blnValidInterface As Boolean
            Dim xmlDocFWRequest As New XmlDocument
            Dim xmlDocFWResponse As New XmlDocument
            ' The skeleton is built before dispatch: a root Request, then Header placed first with
            ' PrependChild and DataBlock appended after it. The back-office request therefore
            ' always reads Request/Header then Request/DataBlock, and the builders fill these two
            ' elements in place.
            Dim parentNode As Xml.XmlElement = xmlDocFWRequest.CreateElement("Request")
            xmlDocFWRequest.AppendChild(parentNode)

            Dim parentNodeHeader As Xml.XmlElement = xmlDocFWRequest.CreateElement("Header")
            xmlDocFWRequest.DocumentElement.PrependChild(parentNodeHeader)

            Dim parentNodeDataBlock As Xml.XmlElement = xmlDocFWRequest.CreateElement("DataBlock")
            xmlDocFWRequest.DocumentElement.AppendChild(parentNodeDataBlock)
            ' Must be set before CreateRequestHeaderBockXml runs, because the header reads this
            ' field for TxnRefNum; for request id 1234 the tag becomes TxnRefNum with text 1234.
            iTxnRefNum = iRequest_Id

            blnValidInterface = True

            ' Each known mode builds the same header and then its data block. A mode that matches
            ' no case, for example 61, leaves the skeleton empty and only clears
            ' blnValidInterface.
            Select Case iInterface_Mode

                Case Interface_Name.OrderConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOrderConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.SubscriptionCashRealization
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockSubscriptionCashRealizationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.EODConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockEODConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.FundBlock
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockFundBlockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.DividendReceivable
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockDividendReceivableXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.DividendSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockDividendSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.FundIncome
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockFundIncomeXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.WHTDistribution
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockWHTDistributionXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.LedgerExport
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockLedgerExportXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.MFDailyDividendAccrual
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockMFDailyDivAccrualXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdSecurityCreation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdSecurityCreationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdOrderConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdOrderConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdFundBlock
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdFundBlockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.ValidateChequeNo
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockValidateChequeNoXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdCashSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthPrdCashSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.UITFUnitSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockUITFUnitSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.UITFCashSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockUITFCashSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Else
                    blnValidInterface = False

            End Select
            ' Only a recognised mode is stored and sent; an unknown mode skips both the request
            ' save and the connector call.
            If blnValidInterface Then
                'The stored copy of the request does not keep the channel password
                Dim xmlDocFWRequestLog As XmlDocument = CType(xmlDocFWRequest.CloneNode(True), XmlDocument)
                Dim pwdNodes As XmlNodeList = xmlDocFWRequestLog.GetElementsByTagName("ChannelPwd")
                ' Only the first ChannelPwd element is masked. The header builder adds exactly
                ' one, and a document without one would be saved unchanged.
                If pwdNodes.Count > 0 Then pwdNodes.Item(0).InnerText = "****"
                ' The request copy is saved before sending, so it is on record even if the
                ' connector call fails. The response is saved later through the same method with 1
                ' instead of 2.
                objclsDBUpdate.SaveRequestResponseXML(iRequest_Id, 2, xmlDocFWRequestLog.InnerXml)
                ' Returns a front-office response for every handled case, because connector and
                ' mapping failures come back as error documents from GenerateErrorXml rather than
                ' as exceptions.
                xmlDocFWResponse = GetResponseFromFWByInterfaceName(xmlDocFWRequest, xmlDocIntegraRequest, iInterface_Mode, iRequest_Id)
            Else
                ' Uses the overload without a back-office reply, so the error has an empty Header.
                ' Because the message is longer than two characters, it becomes ErrorDesc without
                ' a database lookup. The root is INT_Response_ alone because no root name matches
                ' the mode.
                xmlDocFWResponse = GenerateErrorXml(iInterface_Mode, "", "You are calling invalid Interface.")
            End If

            ' Reached for both valid and invalid modes, so an invalid-interface call is still
            ' marked with status 3 and has its error document saved.
            objclsDBUpdate.UpdateRequestStatusByReqId(iRequest_Id, 3, "Request_CompleteTime")
            ' Stores the InnerXml of the mapped front-office response, not the raw back-office
            ' reply.
            objclsDBUpdate.SaveRequestResponseXML(iRequest_Id, 1, xmlDocFWResponse.InnerXml)
            Return xmlDocFWResponse

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the same request as the four-argument overload but writes nothing to the database and
    ''' does not call the back office; the caller receives the back-office request itself, not a
    ''' response. iTxnRefNum is not set here, so TxnRefNum holds whatever the field last held.
    ''' </summary>
    Public Function RequesXmlTransformation(ByVal xmlDocIntegraRequest As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument 'Method Overloaded
        'This function is use to transfrom Integra request XML document into FW Request Xml Document
        'This function call syncronously. during this fucntion we wont touch db.
        Try
            objclsDBUpdate = New CommonLib.clsDBUpdate

            Dim blnValidInterface As Boolean

            Dim xmlDocFWRequest As New XmlDocument
            ' Same Request/Header/DataBlock layout as the four-argument overload, so for the same
            ' input both paths give the same request shape apart from TxnRefNum, TxnDate and
            ' TxnTime.
            Dim parentNode As Xml.XmlElement = xmlDocFWRequest.CreateElement("Request")
            xmlDocFWRequest.AppendChild(parentNode)

            Dim parentNodeHeader As Xml.XmlElement = xmlDocFWRequest.CreateElement("Header")
            xmlDocFWRequest.DocumentElement.PrependChild(parentNodeHeader)

            Dim parentNodeDataBlock As Xml.XmlElement = xmlDocFWRequest.CreateElement("DataBlock")
            xmlDocFWRequest.DocumentElement.AppendChild(parentNodeDataBlock)

            blnValidInterface = True

            ' For a mode with no case, the returned document is the bare skeleton with empty
            ' Header and DataBlock, and no exception is raised.
            Select Case iInterface_Mode

                Case Interface_Name.OrderConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOrderConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.SubscriptionCashRealization
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockSubscriptionCashRealizationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.EODConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockEODConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.FundBlock
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockFundBlockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.DividendReceivable
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockDividendReceivableXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.DividendSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockDividendSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.FundIncome
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockFundIncomeXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.WHTDistribution
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockWHTDistributionXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.LedgerExport
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockLedgerExportXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.MFDailyDividendAccrual
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockMFDailyDivAccrualXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdSecurityCreation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdSecurityCreationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdOrderConfirmation
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdOrderConfirmationXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdFundBlock
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthProdFundBlockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.ValidateChequeNo
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockValidateChequeNoXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.OthPrdCashSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockOthPrdCashSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.UITFUnitSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockUITFUnitSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Interface_Name.UITFCashSettlement
                    CreateRequestHeaderBockXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeHeader, iInterface_Mode)
                    CreateRequestDataBlockUITFCashSettlementXml(xmlDocFWRequest, xmlDocIntegraRequest, parentNodeDataBlock)
                Case Else
                    blnValidInterface = False

            End Select

            Return xmlDocFWRequest

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "Create FW Request DOM Document"
    ''' <summary>
    ''' Fills Header in a fixed tag order: channel routing, transaction date, time and reference,
    ''' service and module ids, version, host user, machine reference, then the validation settings
    ''' and block count. The front-office request must contain AppUserId and MachineIP elements,
    ''' because Item(0) on an empty list yields Nothing and reading InnerText then throws.
    ''' </summary>
    Private Sub CreateRequestHeaderBockXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeHeader As Xml.XmlElement, ByVal iInterface_Mode As Integer)
        Try
            Dim strTxnDate, strTxnTime, strTxnRefNum, strServiceId As String
            Dim strModuleId, strMachineRef, strNumofBlocks, strHostUserId As String
            strHostUserId = xmlComeFromIntegra.GetElementsByTagName("AppUserId").Item(0).InnerText
            strTxnRefNum = Convert.ToString(iTxnRefNum)
            ' The date is day, month and four-digit year with no separators, and the time is
            ' 24-hour HHmmss, both from local time; at 9:05:07 PM TxnTime is 210507.
            strTxnDate = DateTime.Now.ToString("ddMMyyyy")
            strTxnTime = DateTime.Now.ToString("HHmmss")
            strServiceId = GetServiceIdByInterface_Mode(iInterface_Mode)
            ' The module id is derived from the service id rather than the mode, so both lookup
            ' tables must list a new interface. An unmapped mode makes both tags empty.
            strModuleId = GetModuleIdByServiceId(GetServiceIdByInterface_Mode(iInterface_Mode))
            strMachineRef = xmlComeFromIntegra.GetElementsByTagName("MachineIP").Item(0).InnerText
            ' Counts every DataItem element anywhere in the front-office request, matching the
            ' items CreateRequestDataBlock copies: three DataItem elements give NumofBlocks 3, and
            ' none gives 0.
            strNumofBlocks = xmlComeFromIntegra.GetElementsByTagName("DataItem").Count.ToString
            'CreateRoutingChannelTag
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ChannelId", "FWIINB_1")
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ChannelUserId", clsStaticParameterFW.userNameFW)
            ' The real password goes into the request that is sent. Only the stored copy made in
            ' RequesXmlTransformation is masked, and it finds the password by this tag name, so
            ' the tag must stay ChannelPwd.
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ChannelPwd", clsStaticParameterFW.passwordFW)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ChannelType", clsStaticParameterFW.ChannelType)

            'CreateTransactionTags
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "TxnDate", strTxnDate)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "TxnTime", strTxnTime)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "TxnRefNum", strTxnRefNum)

            'CreateServiceTags
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ServiceId", strServiceId)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ModuleId", strModuleId)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "VersionNum", clsStaticParameterFW.VersionNum)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "HostUserId", strHostUserId)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "MachineRef", strMachineRef)

            'Create Validation Tags
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "BatchId", clsStaticParameterFW.BatchId)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "ContinueOnError", clsStaticParameterFW.ContinueOnError)
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "IsOnline", clsStaticParameterFW.IsOnline)
            ' Appended last; the count comes from the front-office document, not from the request
            ' being built, whose data block does not exist yet.
            AddXMLNode(xmlDocFWRequest, parentNodeHeader, "NumofBlocks", strNumofBlocks)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Every per-interface data-block builder in this region delegates to CreateRequestDataBlock
    ''' and returns True or rethrows, so all interfaces share the same DataHead and Data layout. To
    ''' change the layout for one interface, change its own wrapper rather than the shared routine.
    ''' </summary>
    Private Function CreateRequestDataBlockOrderConfirmationXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockSubscriptionCashRealizationXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockEODConfirmationXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockFundBlockXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockDividendReceivableXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockDividendSettlementXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockFundIncomeXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockWHTDistributionXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Ledger export requests are built like all the others; only their response mapping differs,
    ''' with items placed directly under the root.
    ''' </summary>
    Private Function CreateRequestDataBlockLedgerExportXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockMFDailyDivAccrualXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockOthProdSecurityCreationXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockOthProdOrderConfirmationXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockOthProdFundBlockXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Cheque-number checks use the same generic block; the handling specific to this mode is only
    ''' on the response side, in FWRespToIntegraRes.
    ''' </summary>
    Private Function CreateRequestDataBlockValidateChequeNoXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockOthPrdCashSettlementXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockUITFUnitSettlementXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function CreateRequestDataBlockUITFCashSettlementXml(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement) As Boolean
        Try
            CreateRequestDataBlock(xmlDocFWRequest, xmlComeFromIntegra, parentNodeDataBlock)
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies the children of the first DataHead into a new DataHead, then gathers the outer XML of
    ''' every DataItem into one Data element, so the front-office items appear unchanged under
    ''' DataBlock/Data in document order. A request without DataHead throws on Item(0); one with no
    ''' DataItem gives an empty Data.
    ''' </summary>
    Private Sub CreateRequestDataBlock(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal parentNodeDataBlock As Xml.XmlElement)
        Dim outerxml As New System.Text.StringBuilder
        ' Only the first DataHead is used. Its inner markup is re-parsed into the new document
        ' below, so it must be well-formed XML on its own.
        Dim strDataHead As String = xmlComeFromIntegra.GetElementsByTagName("DataHead").Item(0).InnerXml
        Dim DRootDataItem As Xml.XmlElement
        Dim rootDataMain As Xml.XmlElement = xmlDocFWRequest.CreateElement("DataHead")
        ' DataHead is appended before Data so the block reads DataHead then Data. The inner markup
        ' of each is assigned only after both are attached.
        parentNodeDataBlock.AppendChild(rootDataMain)
        Dim nodeDataItemList As XmlNodeList = xmlComeFromIntegra.GetElementsByTagName("DataItem")
        ' GetElementsByTagName returns only elements, so the XmlElement cast in this loop holds
        ' for every node.
        For Each DataItemNode As Xml.XmlElement In nodeDataItemList
            ' OuterXml keeps each DataItem's own tag and attributes, so two items become two
            ' sibling DataItem elements inside Data.
            outerxml.Append(DataItemNode.OuterXml)
        Next
        DRootDataItem = xmlDocFWRequest.CreateElement("Data")
        parentNodeDataBlock.AppendChild(DRootDataItem)
        ' Setting InnerXml parses the string as a fragment of the request document; markup that
        ' does not parse throws here and aborts the whole request build.
        rootDataMain.InnerXml = strDataHead
        DRootDataItem.InnerXml = outerxml.ToString
    End Sub
#End Region

    ''' <summary>
    ''' Sends the request and maps the reply for each known mode, with the same two steps in every
    ''' case. A connector exception becomes a communication-failure error whose ErrorDesc is the
    ''' inner exception's message when that message is longer than two characters. Any other
    ''' exception becomes an error for the code DefaultError, described through the stored-procedure
    ''' lookup.
    ''' </summary>
    Private Function GetResponseFromFWByInterfaceName(ByVal xmlDocFWRequest As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer, ByVal iRequest_Id As Integer) As XmlDocument
        Dim xmlDocFWResponse As New XmlDocument
        Dim xmlDocFWresponseToIntegra As New XmlDocument
        Dim FWConnector As New clsFWConnector
        Dim strErrorCode As String

        Try
            Select Case iInterface_Mode

                Case Interface_Name.OrderConfirmation
                    ' FWRespToIntegraRes catches its own failures, so exceptions reaching the
                    ' handlers below come from the connector call or from building an error
                    ' document.
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)

                Case Interface_Name.SubscriptionCashRealization
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.EODConfirmation
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.FundBlock
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.DividendReceivable
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.DividendSettlement
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.FundIncome
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.WHTDistribution
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.LedgerExport
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.MFDailyDividendAccrual
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.OthPrdSecurityCreation
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.OthPrdOrderConfirmation
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.OthPrdFundBlock
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.ValidateChequeNo
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.OthPrdCashSettlement
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.UITFUnitSettlement
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)
                Case Interface_Name.UITFCashSettlement
                    xmlDocFWResponse = FWConnector.GetFWResponse(xmlDocFWRequest, xmlComeFromIntegra, iInterface_Mode, iRequest_Id)
                    xmlDocFWresponseToIntegra = FWRespToIntegraRes(xmlDocFWResponse, xmlComeFromIntegra, iInterface_Mode)

            End Select
            ' An unmatched mode falls through the Select and returns the empty document created at
            ' the top; the four-argument overload calls this method only after validating the
            ' mode.
            Return xmlDocFWresponseToIntegra

        Catch ex As DrarevanConnector.FWConnectorException
            strErrorCode = CommonLib.clsStaticParameter.ErrorRespCodeCommunicationFailed
            ' xmlDocFWResponse is still the empty document created at the top when the connector
            ' throws, so the error's Header stays empty.
            Return GenerateErrorXml(iInterface_Mode, strErrorCode, xmlDocFWResponse, ex.InnerException.Message)
        Catch ex As Exception
            ' Passed as a response code to the stored-procedure lookup, so ErrorDesc shows
            ' whatever description the database holds for DefaultError.
            strErrorCode = "DefaultError"
            Return GenerateErrorXml(iInterface_Mode, strErrorCode, xmlDocFWResponse)
        End Try
    End Function

#Region "Transfrom FW Response to Integra Response"
    ''' <summary>
    ''' Builds a front-office response whose root is INT_Response_ plus the interface name. Ledger
    ''' export (59) puts Header and flat DataItem elements directly under the root. Every other mode
    ''' nests ResStatus, ErrorDesc, an optional DataHead and DataDetail/DataItem under Data. A
    ''' missing element read through Item(0) throws, and the catch returns a transformation-error
    ''' document.
    ''' </summary>
    Private Function FWRespToIntegraRes(ByVal xmlDocFWResponse As XmlDocument, ByVal xmlComeFromIntegra As XmlDocument, ByVal iInterface_Mode As Integer) As XmlDocument
        Dim xmlDocForIntegraResponse As New XmlDocument
        Try
            Dim rootElemntName As String = CreateRootElementForIntegraResponse(xmlDocForIntegraResponse, iInterface_Mode)
            Dim rootNode As Xml.XmlElement = xmlDocForIntegraResponse.CreateElement(rootElemntName)
            xmlDocForIntegraResponse.AppendChild(rootNode)
            Select Case iInterface_Mode
                Case Interface_Name.LedgerExport
                    Dim hdr As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootNode, "Header")
                    ' The back-office Header is copied verbatim, so whatever the reply carries
                    ' there reaches the front office unchanged. A reply with no Header throws here
                    ' and ends in the catch.
                    hdr.InnerXml = xmlDocFWResponse.GetElementsByTagName("Header").Item(0).InnerXml
                    'Ledger export will not come with DataHead. so we are manipulating RootNode.
                    Dim nodeDataList As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("DataItem")
                    ' Each reply DataItem yields one output DataItem. VoucherNumber and
                    ' LedgerAccountCode must exist inside every item, or the mapping falls to the
                    ' catch.
                    If nodeDataList.Count > 0 Then
                        For Each DataItemNode As Xml.XmlElement In nodeDataList
                            Dim DRootDataItemNode As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootNode, "DataItem")
                            AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "VoucherNumber", DataItemNode.GetElementsByTagName("VoucherNumber").Item(0).InnerText)
                            AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "LedgerAccountCode", DataItemNode.GetElementsByTagName("LedgerAccountCode").Item(0).InnerText)
                            ' The presence test covers the whole reply, but the three values are
                            ' read inside the current item. Once any Status exists, every item
                            ' needs its own Status, Error_Code and Error_Message.
                            If xmlDocFWResponse.GetElementsByTagName("Status").Count > 0 Then
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Status", DataItemNode.GetElementsByTagName("Status").Item(0).InnerText)
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Error_Code", DataItemNode.GetElementsByTagName("Error_Code").Item(0).InnerText)
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Error_Message", DataItemNode.GetElementsByTagName("Error_Message").Item(0).InnerText)
                            End If

                        Next
                    End If
                Case Else
                    Dim hdr As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootNode, "Header")
                    hdr.InnerXml = xmlDocFWResponse.GetElementsByTagName("Header").Item(0).InnerXml

                    Dim rootData As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootNode, "Data")
                    ' ResStatus is S only when the reply has exactly one HostStatus equal to S in
                    ' either case. ErrorDesc is derived from HostResponseCode by
                    ' GetErrorDescMainFWResponse.
                    Dim rootResStatus As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootData, "ResStatus", GetHostStatusFWResponse(xmlDocFWResponse))
                    Dim rootErrorDesc As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootData, "ErrorDesc", GetErrorDescMainFWResponse(xmlDocFWResponse))
                    ' Adds DataHead only when the reply has one, so consumers must allow for its
                    ' absence; DataDetail follows it either way.
                    AddDataHeadInIntegraResXML(xmlDocForIntegraResponse, xmlDocFWResponse, rootData)
                    Dim DRootDataDetail As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, rootData, "DataDetail")
                    ' DataDetail stays empty when the reply has no DataItem; if HostStatus was S,
                    ' GetErrorDescMainFWResponse has already reported No Record Found for that
                    ' case.
                    Dim nodeDataList As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("DataItem")
                    If nodeDataList.Count > 0 Then

                        For Each DataItemNode As Xml.XmlElement In nodeDataList
                            Dim DRootDataItemNode As Xml.XmlElement = AddXMLNode(xmlDocForIntegraResponse, DRootDataDetail, "DataItem")
                            ' The fields below are read either inside the current item (modes 57
                            ' and 60, OrderNo and the Status block) or from the whole reply.
                            ' Whole-reply reads take the first match, so with several items each
                            ' output item repeats the first match's value.
                            If iInterface_Mode = Interface_Name.EODConfirmation Then
                                ' EOD fields come from the first match in the whole reply, so
                                ' every output item gets the same EODDate, IsEODCompleted and
                                ' IsReconCompleted.
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "EODDate", xmlDocFWResponse.GetElementsByTagName("EODDate").Item(0).InnerText)
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "IsEODCompleted", xmlDocFWResponse.GetElementsByTagName("IsEODCompleted").Item(0).InnerText)
                                AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "IsReconCompleted", xmlDocFWResponse.GetElementsByTagName("IsReconCompleted").Item(0).InnerText)
                            Else
                                If iInterface_Mode = Interface_Name.DividendReceivable Or iInterface_Mode = Interface_Name.DividendSettlement Then
                                    ' DividendReceivable and DividendSettlement read ReferenceID
                                    ' from the whole reply, while FundIncome reads it inside each
                                    ' item on the next branch.
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ReferenceID", xmlDocFWResponse.GetElementsByTagName("ReferenceID").Item(0).InnerText)
                                ElseIf iInterface_Mode = Interface_Name.FundIncome Then   'for the FundIncome API the ReferenceID is taken from each data item
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ReferenceID", DataItemNode.GetElementsByTagName("ReferenceID").Item(0).InnerText)
                                ElseIf iInterface_Mode = Interface_Name.MFDailyDividendAccrual Then
                                    ' Daily accrual reads PlanCode and DividendAmount inside each
                                    ' item, so each output item keeps its own plan's amount.
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "PlanCode", DataItemNode.GetElementsByTagName("PlanCode").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "DividendAmount", DataItemNode.GetElementsByTagName("DividendAmount").Item(0).InnerText)
                                ElseIf iInterface_Mode = Interface_Name.OthPrdSecurityCreation Then
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "SchemeName", xmlDocFWResponse.GetElementsByTagName("SchemeName").Item(0).InnerText)
                                ElseIf iInterface_Mode = Interface_Name.ValidateChequeNo Then 'if flow come under ValidateChequeNo API then we add element related to this interface
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ChequeNo", xmlDocFWResponse.GetElementsByTagName("ChequeNo").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "IsAvailable", xmlDocFWResponse.GetElementsByTagName("IsAvailable").Item(0).InnerText)
                                    ' The comparison is case-sensitive against exactly False:
                                    ' IsAvailable False gives Status S, while True, false or any
                                    ' other text gives F.
                                    If xmlDocFWResponse.GetElementsByTagName("IsAvailable").Item(0).InnerText = "False" Then
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Status", "S")
                                    Else
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Status", "F")
                                    End If
                                ElseIf iInterface_Mode = Interface_Name.UITFUnitSettlement Or iInterface_Mode = Interface_Name.UITFCashSettlement Then

                                Else
                                    ' Reached by every mode not handled above. Mode 58 copies six
                                    ' fields from the whole reply; the others copy only OrderNo.
                                    If iInterface_Mode = Interface_Name.WHTDistribution Then
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ReferenceID", xmlDocFWResponse.GetElementsByTagName("ReferenceID").Item(0).InnerText)
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ProductClass", xmlDocFWResponse.GetElementsByTagName("ProductClass").Item(0).InnerText)
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "SecurityCode", xmlDocFWResponse.GetElementsByTagName("SecurityCode").Item(0).InnerText)
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "IncomeType", xmlDocFWResponse.GetElementsByTagName("IncomeType").Item(0).InnerText)
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "DistributedAmount", xmlDocFWResponse.GetElementsByTagName("DistributedAmount").Item(0).InnerText)
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "TaxAmount", xmlDocFWResponse.GetElementsByTagName("TaxAmount").Item(0).InnerText)
                                    Else
                                        AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "OrderNo", DataItemNode.GetElementsByTagName("OrderNo").Item(0).InnerText)
                                    End If
                                End If
                            End If
                            ' FundIncome never gets the Status block. Instead, when the reply has
                            ' any HostStatus, six more fields are read from inside the current
                            ' item, each of which must exist.
                            If iInterface_Mode = Interface_Name.FundIncome Then   'if flow come under FundIncome API then we add element related to this interface
                                If xmlDocFWResponse.GetElementsByTagName("HostStatus").Count > 0 Then
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ProductClass", DataItemNode.GetElementsByTagName("ProductClass").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "SecurityCode", DataItemNode.GetElementsByTagName("SecurityCode").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "IncomeType", DataItemNode.GetElementsByTagName("IncomeType").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "DistributedAmount", DataItemNode.GetElementsByTagName("DistributedAmount").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "AssetTypeID", DataItemNode.GetElementsByTagName("AssetTypeID").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "SecurityID", DataItemNode.GetElementsByTagName("SecurityID").Item(0).InnerText)
                                End If
                            Else
                                ' The presence test covers the whole reply, but the four values
                                ' are read inside the current item. Once any Status exists, every
                                ' item needs its own Status, ReferenceNo, Error_Code and Error_Message.
                                If xmlDocFWResponse.GetElementsByTagName("Status").Count > 0 Then
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Status", DataItemNode.GetElementsByTagName("Status").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "ReferenceNo", DataItemNode.GetElementsByTagName("ReferenceNo").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Error_Code", DataItemNode.GetElementsByTagName("Error_Code").Item(0).InnerText)
                                    AddXMLNode(xmlDocForIntegraResponse, DRootDataItemNode, "Error_Message", DataItemNode.GetElementsByTagName("Error_Message").Item(0).InnerText)
                                End If
                            End If
                        Next
                    End If

            End Select
            Return xmlDocForIntegraResponse

        Catch ex As Exception
            ' Uses the overload that copies the reply's Header when present, so a reply that
            ' failed partway through mapping still returns its header with HostStatus F.
            Dim strErrorCode As String = CommonLib.clsStaticParameter.ErrorRespCodeXMLTransformation
            Return GenerateErrorXml(iInterface_Mode, strErrorCode, xmlDocFWResponse)
        End Try

    End Function
#End Region

#Region "Generic functions"
    ''' <summary>
    ''' Maps an interface mode to the back-office service id. A mode with no case yields an empty
    ''' string, which in turn gives an empty module id.
    ''' </summary>
    Private Function GetServiceIdByInterface_Mode(ByVal iInterface_Mode As Integer) As String
        Dim strServiceId As String = ""
        Select Case iInterface_Mode
            Case Interface_Name.OrderConfirmation
                strServiceId = "FWORDCONF"
            Case Interface_Name.SubscriptionCashRealization
                strServiceId = "FWBANKSET"
            Case Interface_Name.EODConfirmation
                strServiceId = "FWEODCONF"
            Case Interface_Name.FundBlock
                strServiceId = "FWFNDBLK"
            Case Interface_Name.DividendReceivable
                strServiceId = "FWDIVREC"
            Case Interface_Name.DividendSettlement
                strServiceId = "FWDIVSETT"
            Case Interface_Name.FundIncome
                strServiceId = "FWWHTREQ"
            Case Interface_Name.WHTDistribution
                strServiceId = "FWWHTCALCTAX"
            Case Interface_Name.LedgerExport
                strServiceId = "FWACCENTIN"
            Case Interface_Name.MFDailyDividendAccrual
                strServiceId = "FWDLYDIVACC"
            Case Interface_Name.OthPrdSecurityCreation
                strServiceId = "OTHERPRDSCHCR"
            Case Interface_Name.OthPrdOrderConfirmation
                strServiceId = "FWOTHORDCONF"
            Case Interface_Name.OthPrdFundBlock
                strServiceId = "FWOTHFNDBLK"
            Case Interface_Name.ValidateChequeNo
                strServiceId = "FWCHKNO"
            Case Interface_Name.OthPrdCashSettlement
                strServiceId = "FWOTHCASHSETT"
            Case Interface_Name.UITFUnitSettlement
                strServiceId = "FWBLKORDCONF"
            Case Interface_Name.UITFCashSettlement
                strServiceId = "FWBLKBANKSET"
        End Select
        Return strServiceId
    End Function
    ''' <summary>
    ''' Keyed on the service id, so it must stay in step with GetServiceIdByInterface_Mode. An
    ''' unknown or empty service id returns an empty string, and for three services the module id
    ''' equals the service id.
    ''' </summary>
    Private Function GetModuleIdByServiceId(ByVal strServiceId As String) As String
        Dim strModuleId As String = ""
        If strServiceId = "FWORDCONF" Then
            strModuleId = "FWOC"
        ElseIf strServiceId = "FWBANKSET" Then
            strModuleId = "FWBS"
        ElseIf strServiceId = "FWEODCONF" Then
            strModuleId = "FWEC"
        ElseIf strServiceId = "FWFNDBLK" Then
            strModuleId = "FWFB"
        ElseIf strServiceId = "FWDIVREC" Then

            strModuleId = "FWDR"
        ElseIf strServiceId = "FWDIVSETT" Then
            strModuleId = "FWDS"
        ElseIf strServiceId = "FWWHTREQ" Then
            strModuleId = "FWWR"
        ElseIf strServiceId = "FWWHTCALCTAX" Then
            strModuleId = "FWCT"
        ElseIf strServiceId = "FWACCENTIN" Then
            strModuleId = "FWLE"
        ElseIf strServiceId = "FWDLYDIVACC" Then
            strModuleId = "FWDDA"
        ElseIf strServiceId = "OTHERPRDSCHCR" Then
            strModuleId = "FWOTHSCH"
        ElseIf strServiceId = "FWOTHORDCONF" Then
            strModuleId = "FWOTHOC"
        ElseIf strServiceId = "FWOTHFNDBLK" Then
            strModuleId = "FWOTHFB"
        ElseIf strServiceId = "FWCHKNO" Then
            strModuleId = "FWCHKNO"
        ElseIf strServiceId = "FWOTHCASHSETT" Then
            strModuleId = "FWOTHCS"
        ElseIf strServiceId = "FWBLKORDCONF" Then
            strModuleId = "FWBLKORDCONF"
        ElseIf strServiceId = "FWBLKBANKSET" Then
            strModuleId = "FWBLKBANKSET"
        End If

        Return strModuleId
    End Function
#End Region

#Region "Related to Integra Response"
    ''' <summary>
    ''' The name depends only on the mode: for FundBlock (54) the result is INT_Response_FundBlock,
    ''' and for an unknown mode only the prefix INT_Response_ is returned, which is still a valid
    ''' element name.
    ''' </summary>
    Private Function CreateRootElementForIntegraResponse(ByVal xmlDocFWRespToIntegraRes As XmlDocument, ByVal iInterface_Mode As Integer) As String
        Dim RootElementName As String = ""
        Select Case iInterface_Mode
            Case Interface_Name.OrderConfirmation
                RootElementName = "OrderConfirmation"
            Case Interface_Name.SubscriptionCashRealization
                RootElementName = "SubscriptionCashRealization"
            Case Interface_Name.EODConfirmation
                RootElementName = "EODConfirmation"
            Case Interface_Name.FundBlock
                RootElementName = "FundBlock"
            Case Interface_Name.DividendReceivable
                RootElementName = "DividendReceivable"
            Case Interface_Name.DividendSettlement
                RootElementName = "DividendSettlement"
            Case Interface_Name.FundIncome
                RootElementName = "FundIncome"
            Case Interface_Name.WHTDistribution
                RootElementName = "WHTDistribution"
            Case Interface_Name.LedgerExport
                RootElementName = "LedgerExport"
            Case Interface_Name.MFDailyDividendAccrual
                RootElementName = "MFDailyDividendAccrual"
            Case Interface_Name.OthPrdSecurityCreation
                RootElementName = "OthPrdSecurityCreation"
            Case Interface_Name.OthPrdOrderConfirmation
                RootElementName = "OthPrdOrderConfirmation"
            Case Interface_Name.OthPrdFundBlock
                RootElementName = "OthPrdFundBlock"
            Case Interface_Name.ValidateChequeNo
                RootElementName = "ValidateChequeNo"
            Case Interface_Name.OthPrdCashSettlement
                RootElementName = "OthPrdCashSettlement"
            Case Interface_Name.UITFUnitSettlement
                RootElementName = "UITFUnitSettlement"
            Case Interface_Name.UITFCashSettlement
                RootElementName = "UITFCashSettlement"
        End Select

        ' The prefix is added after the Select, so every response and error root starts with
        ' INT_Response_.
        RootElementName = "INT_Response_" & RootElementName
        Return RootElementName
    End Function
    ''' <summary>
    ''' Copies the first DataHead's inner markup into a new DataHead under Data. With no DataHead in
    ''' the reply nothing is added, and True is returned in both cases.
    ''' </summary>
    Private Function AddDataHeadInIntegraResXML(ByVal xmlLDocForIntegraResponse As XmlDocument, ByVal xmlDocFWResponse As XmlDocument, ByVal rootNodeData As Xml.XmlElement) As Boolean
        If xmlDocFWResponse.GetElementsByTagName("DataHead").Count > 0 Then
            Dim rootDataHead As Xml.XmlElement = AddXMLNode(xmlLDocForIntegraResponse, rootNodeData, "DataHead")
            rootDataHead.InnerXml = xmlDocFWResponse.GetElementsByTagName("DataHead").Item(0).InnerXml


        End If

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Builds a relative XPath by prefixing the name of the document's first child, so strNodePath
    ''' must start with a separator: a root Request and the path /Header/TxnDate give
    ''' Request/Header/TxnDate. The first child must be the root element, and a path that matches
    ''' nothing makes InnerXml throw on Nothing.
    ''' </summary>
    Private Function GetSingleNodeTextbyNodePath(ByVal xmlDocfromIntegra As XmlDocument, ByVal strNodePath As String) As String
        strNodePath = xmlDocfromIntegra.FirstChild.LocalName & strNodePath
        Dim xmlTextNode As Xml.XmlNode = xmlDocfromIntegra.SelectSingleNode(strNodePath)
        Return xmlTextNode.InnerXml
    End Function

#Region "Commonly Used Functions of this class"

    ''' <summary>
    ''' The element is attached before its text. CreateTextNode stores markup characters as text, so
    ''' a value like a&lt;b is escaped on output instead of becoming child elements. The new element
    ''' is returned so callers can nest under it.
    ''' </summary>
    Private Function AddXMLNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As Xml.XmlElement, ByVal strNode As String, ByVal strNodeText As String) As Xml.XmlElement
        'This function is use for add a single node with text in a parent node
        Dim elem As Xml.XmlElement = xmlDoc.CreateElement(strNode)
        Dim text As Xml.XmlText = xmlDoc.CreateTextNode(strNodeText)
        parentNode.AppendChild(elem)
        elem.AppendChild(text)

        Return elem
    End Function
    ''' <summary>
    ''' The element gets no child nodes, so it serialises as a self-closing tag until content or
    ''' InnerXml is added.
    ''' </summary>
    Private Function AddXMLNode(ByVal xmlDoc As XmlDocument, ByVal parentNode As Xml.XmlElement, ByVal strNode As String) As Xml.XmlElement
        'This function is use for add a single empty node in a parent node
        Dim elem As Xml.XmlElement = xmlDoc.CreateElement(strNode)
        parentNode.AppendChild(elem)

        Return elem
    End Function
    ''' <summary>
    ''' Creates an element carrying one attribute and no text.
    ''' </summary>
    Private Function AddXMLNodeWithAttribute(ByVal xmlDoc As XmlDocument, ByVal parentNode As Xml.XmlElement, ByVal strNode As String, ByVal strAttributeName As String, ByVal strAttributeValue As String) As Xml.XmlElement
        'This function is use for add a single node with an attribute in a parent node
        Dim elem As Xml.XmlElement = xmlDoc.CreateElement(strNode)
        elem.SetAttribute(strAttributeName, strAttributeValue)
        parentNode.AppendChild(elem)
        Return elem
    End Function
    ''' <summary>
    ''' Same as the text overload of AddXMLNode, plus one attribute set before the element is
    ''' attached.
    ''' </summary>
    Private Function AddXMLNodeWithAttribute(ByVal xmlDoc As XmlDocument, ByVal parentNode As Xml.XmlElement, ByVal strNode As String, ByVal strNodeText As String, ByVal strAttributeName As String, ByVal strAttributeValue As String) As Xml.XmlElement
        'This function is use for add a single node with text and an attribute in a parent node
        Dim elem As Xml.XmlElement = xmlDoc.CreateElement(strNode)
        Dim text As Xml.XmlText = xmlDoc.CreateTextNode(strNodeText)
        elem.SetAttribute(strAttributeName, strAttributeValue)
        parentNode.AppendChild(elem)
        elem.AppendChild(text)
        Return elem
    End Function

#End Region

#Region "Error Generation Methods "
    ''' <summary>
    ''' Builds an error response when there is no back-office reply: the root INT_Response_ plus the
    ''' interface name, an empty Header, and Data holding HostStatus F and ErrorDesc. Header and
    ''' Data come from the text overload with an empty string, so each holds an empty text node,
    ''' unlike the other overload.
    ''' </summary>
    Private Function GenerateErrorXml(ByVal iInterface_Mode As Integer, ByVal ErrorRespCode As String, Optional ByVal strCustomErrorMsg As String = "") As XmlDocument
        Dim xmlDocErrorResponse As New XmlDocument
        Dim root_response As Xml.XmlElement
        Dim strRootName As String = CreateRootElementForIntegraResponse(xmlDocErrorResponse, iInterface_Mode)
        root_response = xmlDocErrorResponse.CreateElement(strRootName)
        xmlDocErrorResponse.AppendChild(root_response)


        'create root Node
        Dim root_Header As Xml.XmlElement = AddXMLNode(xmlDocErrorResponse, root_response, "Header", "")
        Dim root_Data As Xml.XmlElement = AddXMLNode(xmlDocErrorResponse, root_response, "Data", "")

        Dim strErrorDesc As String = ""
        ' A message of three or more characters is used as is. An empty, one-character or
        ' two-character message falls back to the database description for the response code, so
        ' passing OK as a message still triggers the lookup.
        If strCustomErrorMsg.Length > 2 Then
            strErrorDesc = strCustomErrorMsg
        Else
            strErrorDesc = GetErrorDescByRespCode(ErrorRespCode)
            ' ToUpper makes the check case-insensitive, so CommunicationFailed and
            ' COMMUNICATIONFAILED both get the fixed prefix; other codes keep the plain
            ' description.
            If ErrorRespCode.ToUpper = "COMMUNICATIONFAILED" Then
                strErrorDesc = "Drarevan - " & strErrorDesc
            End If
        End If

        AddXMLNode(xmlDocErrorResponse, root_Data, "HostStatus", "F")
        AddXMLNode(xmlDocErrorResponse, root_Data, "ErrorDesc", strErrorDesc)

        Return xmlDocErrorResponse
    End Function
    ''' <summary>
    ''' Same layout as the other overload, except that Header is filled from the reply's first
    ''' Header when one exists and otherwise stays an element with no children.
    ''' </summary>
    Private Function GenerateErrorXml(ByVal iInterface_Mode As Integer, ByVal ErrorRespCode As String, ByVal xmlDocFWResponse As XmlDocument, Optional ByVal strCustomErrorMsg As String = "") As XmlDocument
        Dim xmlDocErrorResponse As New XmlDocument
        Dim root_response As Xml.XmlElement
        Dim strRootName As String = CreateRootElementForIntegraResponse(xmlDocErrorResponse, iInterface_Mode)
        root_response = xmlDocErrorResponse.CreateElement(strRootName)
        xmlDocErrorResponse.AppendChild(root_response)


        'create root Node
        Dim root_Header As Xml.XmlElement = AddXMLNode(xmlDocErrorResponse, root_response, "Header")
        ' An empty document passed in, as when the connector throws before replying, has no
        ' Header, so the copy is skipped.
        If xmlDocFWResponse.GetElementsByTagName("Header").Count > 0 Then
            root_Header.InnerXml = xmlDocFWResponse.GetElementsByTagName("Header").Item(0).InnerXml
        End If
        Dim root_Data As Xml.XmlElement = AddXMLNode(xmlDocErrorResponse, root_response, "Data")

        Dim strErrorDesc As String = ""
        If strCustomErrorMsg.Length > 2 Then
            strErrorDesc = strCustomErrorMsg
        Else
            strErrorDesc = GetErrorDescByRespCode(ErrorRespCode)
            If ErrorRespCode.ToUpper = "COMMUNICATIONFAILED" Then
                strErrorDesc = "Drarevan - " & strErrorDesc
            End If
        End If

        AddXMLNode(xmlDocErrorResponse, root_Data, "HostStatus", "F")
        AddXMLNode(xmlDocErrorResponse, root_Data, "ErrorDesc", strErrorDesc)

        Return xmlDocErrorResponse
    End Function
    Private Function GetErrorDescByRespCode(ByVal strRespCode As String) As String
        Dim strErrorDesc As String = ""
        ' Single quotes in the code are doubled so the value stays one string literal in the
        ' stored-procedure call; a'b becomes a''b.
        sql = "UspGetErrorDesc @RespCode = '" & Replace(strRespCode, "'", "''") & "'"
        objDal = New CommonLib.NewDal
        ' The result is the scalar the procedure returns, so the description for any code, known
        ' or not, depends entirely on the database.
        strErrorDesc = objDal.ExecScalerQuiery(sql)
        Return strErrorDesc
    End Function
#End Region

    ''' <summary>
    ''' Returns S only when the reply has exactly one HostStatus element whose text is S or s. No
    ''' element, two elements or any other text gives F.
    ''' </summary>
    Private Function GetHostStatusFWResponse(ByVal xmlDocFWResponse As XmlDocument) As Char
        Dim charStatus As Char = "F"
        Dim nodelist As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("HostStatus")
        If nodelist.Count = 1 AndAlso nodelist.Item(0).InnerText.ToUpper = "S" Then
            charStatus = "S"
        Else
            charStatus = "F"
        End If

        Return charStatus
    End Function
    ''' <summary>
    ''' Applies the same rule as GetHostStatusFWResponse to Status elements: exactly one element,
    ''' with text S in either case, gives S.
    ''' </summary>
    Private Function GetStatusFWResponse(ByVal xmlDocFWResponse As XmlDocument) As Char
        Dim charStatus As Char = "F"
        Dim nodelist As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("Status")
        If nodelist.Count = 1 AndAlso nodelist.Item(0).InnerText.ToUpper = "S" Then
            charStatus = "S"
        Else
            charStatus = "F"
        End If

        Return charStatus
    End Function
    ''' <summary>
    ''' Translates the first HostResponseCode into a fixed message. Unlisted codes give an empty
    ''' string, and some messages keep a leading space as written. A reply without HostResponseCode
    ''' gets a fixed invalid-response message.
    ''' </summary>
    Private Function GetErrorDescMainFWResponse(ByVal xmlDocFWResponse As XmlDocument) As String
        Dim strErrorDesc As String = ""
        Dim nodeList As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("HostResponseCode")

        If nodeList.Count > 0 Then
            Dim strHostResponseCode As String = nodeList.Item(0).InnerText
            Select Case strHostResponseCode
                Case "1001"
                    strErrorDesc = "Invalid input XML"
                Case "1002"
                    strErrorDesc = " Invalid Channel Name"
                Case "1003"
                    strErrorDesc = "Required XML Tag is not found"
                Case "1004"
                    strErrorDesc = " Incorrect UserId or Password"
                Case "1005"
                    strErrorDesc = " Input XML is invalid: ServiceId is not found"
                Case "1006"
                    strErrorDesc = " Unknown Error occurred"
                Case "1007"
                    strErrorDesc = "Time out expired"
                Case "1008"
                    strErrorDesc = " No Record Found"
                Case "1009"
                    strErrorDesc = "Internal Error occurred: Please Contact Administrator"
                Case Else
                    strErrorDesc = ""
            End Select
            ' HostStatus must exist whenever HostResponseCode does; otherwise Item(0) is Nothing
            ' and the throw ends in the caller's catch. A successful reply with no DataItem
            ' replaces any text based on the code with No Record Found.
            If xmlDocFWResponse.GetElementsByTagName("HostStatus").Item(0).InnerText.ToUpper = "S" And xmlDocFWResponse.GetElementsByTagName("DataItem").Count = 0 Then
                strErrorDesc = "No Record Found"
            End If

        Else
            strErrorDesc = "Invalid Response come from Drarevan"
        End If

        Return strErrorDesc
    End Function
    ''' <summary>
    ''' When HostResponseCode exists, the result comes from the first ofsStandardEnquiry element.
    ''' Its status attribute OK gives an empty string and NO-RECORDS gives No Record Found. Any
    ''' other status, a missing attribute or a missing element gives an invalid-response message.
    ''' Without HostResponseCode the result is an empty string.
    ''' </summary>
    Private Function GetErrorDescFWResponse(ByVal iInterface_Mode As Integer, ByVal xmlDocFWResponse As XmlDocument) As String
        Dim strDescription As String = ""
        Dim nodeList As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("HostResponseCode")

        'using Drarevan Enquiry Parent node "ofsStandardEnquiry" status attribute  
        If nodeList.Count > 0 Then
            Dim strCode As String = nodeList.Item(0).InnerText
            Select Case strCode
                Case "1001"
                    strDescription = "Invalid input XML"
                Case "1002"
                    strDescription = " Invalid Channel Name"
                Case "1003"
                    strDescription = "Required XML Tag is not found"
                Case "1004"
                    strDescription = " Incorrect UserId or Password"
                Case "1005"
                    strDescription = " Input XML is invalid: ServiceId is not found"
                Case "1006"
                    strDescription = "  Unknown Error occurred"
                Case "1007"
                    strDescription = "Time out expired"
                Case "1008"
                    strDescription = " No Record Found"
                Case "1009"
                    strDescription = "Internal Error occurred: Please Contact Administrator"
                Case Else
                    strDescription = ""
            End Select

            Dim nodeEnq As XmlNodeList = xmlDocFWResponse.GetElementsByTagName("ofsStandardEnquiry")

            If nodeEnq.Count > 0 Then
                Dim attrib As XmlAttribute = nodeEnq.Item(0).Attributes.GetNamedItem("status")
                If Not attrib Is Nothing Then
                    ' Status comparisons ignore case through ToUpper, so ok and OK both clear the
                    ' description.
                    If attrib.Value.ToUpper = "OK" Then
                        strDescription = ""
                    ElseIf attrib.Value.ToUpper = "NO-RECORDS" Then
                        strDescription = "No Record Found"
                    Else
                        strDescription = "Invalid Response come form FW"
                    End If
                Else
                    strDescription = "Invalid Response come form FW, Status attribute is not exist."
                End If
            Else
                strDescription = "Invalid Response come form FW"
            End If


        End If

        Return strDescription
    End Function
End Class
