Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Web.Services.Protocols

''' <summary>
''' Checks how R_Exception collects errors, throws them, and converts them to and from WCF faults
''' and SOAP exceptions.
''' </summary>
Public Class ErrorTests
    ''' <summary>
    ''' Flattens each error as "No=Descp" followed by each of its details as "|No=Descp", joining
    ''' the errors with ";", so that a whole list, including its order, can be compared as one
    ''' string.
    ''' </summary>
    Private Shared Function _Describe(poErrors As List(Of R_Error)) As String
        Return String.Join(";", poErrors.Select(Function(x) x.ErrNo & "=" & x.ErrDescp & String.Concat(x.ErrorDetails.Select(Function(d) "|" & d.ErrNo & "=" & d.ErrDescp))))
    End Function

    ''' <summary>
    ''' The first error has a detail and the second has none, so a round trip that lost a detail or
    ''' swapped the order would show up.
    ''' </summary>
    Private Shared Function _TwoErrors() As R_Exception
        Dim loEx As New R_Exception
        loEx.Add("10", "first", "01", "detail")
        loEx.Add("11", "second")
        Return loEx
    End Function

    ''' <summary>
    ''' All four Add forms make Haserror true, but the error whose description is " errlang " is
    ''' missing from the thrown list, while the others keep the order in which they were added.
    ''' </summary>
    <Fact>
    Public Sub Add_CollectsEveryForm_AndThrowDropsErrLang()
        Dim loEx As New R_Exception
        loEx.Add("1", "plain")
        loEx.Add("2", "with detail", "01", "the detail")
        loEx.Add("3", " errlang ")
        loEx.Add(New R_Error("4", "error", New List(Of R_ErrorDetail) From {New R_ErrorDetail("02", "listed")}))
        Assert.True(loEx.Haserror)

        Dim loThrown = Assert.Throws(Of R_Exception)(Sub() loEx.ThrowExceptionIfErrors())
        Assert.Equal("1=plain;2=with detail|01=the detail;4=error|02=listed", _Describe(loThrown.ErrorList))
    End Sub

    ''' <summary>
    ''' A thrown plain exception gets a detail naming its method and type; the "Bad Serial Number"
    ''' message gets the contact detail instead; an exception that was never thrown, having no stack
    ''' trace, keeps only its message and gets no detail.
    ''' </summary>
    <Fact>
    Public Sub Add_PlainException_NamesFunctionAndType_OrContact()
        Dim loEx As New R_Exception
        Try
            Throw New InvalidOperationException("broken")
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        Try
            Throw New Exception("Bad Serial Number")
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        loEx.Add(New Exception("never thrown"))

        Assert.Equal("function Add_PlainException_NamesFunctionAndType_OrContact on object RCommon.Tests.ErrorTests", loEx.ErrorList(0).ErrorDetails(0).ErrDescp)
        Assert.Equal("Please contact Northwind", loEx.ErrorList(1).ErrorDetails(0).ErrDescp)
        Assert.Equal("never thrown", loEx.ErrorList(2).ErrDescp)
        Assert.False(loEx.ErrorList(2).HasErrorDetail)
        ' Building an R_Exception from an existing list keeps all three entries.
        Assert.Equal(3, New R_Exception(loEx.ErrorList).ErrorList.Count)
    End Sub

    ''' <summary>
    ''' The fault detail is passed through DataContractSerializer, as it would be when crossing the
    ''' wire, and adding the fault back restores the same errors and details.
    ''' </summary>
    <Fact>
    Public Sub ServiceException_CrossesTheWire_AndComesBack()
        Dim loEx As R_Exception = _TwoErrors()
        Dim loFault = Assert.Throws(Of FaultException(Of R_ServiceExceptions))(Sub() loEx.ConvertAndThrowToServiceExceptionIfErrors())

        Dim loSerializer As New DataContractSerializer(GetType(R_ServiceExceptions))
        Dim loDetail As R_ServiceExceptions
        Using loStream As New IO.MemoryStream
            loSerializer.WriteObject(loStream, loFault.Detail)
            loStream.Position = 0
            loDetail = DirectCast(loSerializer.ReadObject(loStream), R_ServiceExceptions)
        End Using

        Dim loBack As New R_Exception
        loBack.Add(New FaultException(Of R_ServiceExceptions)(loDetail, "reason"))
        Assert.Equal("10=first|01=detail;11=second", _Describe(loBack.ErrorList))
        ' An R_Exception with no errors must return from the convert-and-throw call without
        ' throwing, or the test fails.
        Call New R_Exception().ConvertAndThrowToServiceExceptionIfErrors()
    End Sub

    ''' <summary>
    ''' The SOAP message packs each error as description, backtick, number, writes its details the
    ''' same way after "|", and joins errors with "@@"; Add parses that format back into errors.
    ''' </summary>
    <Fact>
    Public Sub SoapException_GivesBackExactlyTheErrors()
        Dim loEx As R_Exception = _TwoErrors()
        Dim loSoap = Assert.Throws(Of SoapException)(Sub() loEx.ConvertAndThrowToSOAPExceptionIfErrors())
        Assert.Equal("first`10|detail`01@@second`11", loSoap.Message)

        Dim loBack As New R_Exception
        loBack.Add(loSoap)
        Assert.Equal("10=first|01=detail;11=second", _Describe(loBack.ErrorList))

        ' A SoapException whose message lacks that format becomes a single error numbered 001 that
        ' carries the whole message.
        Dim loNoNumber As New R_Exception
        loNoNumber.Add(New SoapException("bare", SoapException.ServerFaultCode))
        Assert.Equal("001=bare", _Describe(loNoNumber.ErrorList))
    End Sub

    ''' <summary>
    ''' A 600-character description gives a message of exactly 500 characters, so longer messages
    ''' are cut to 500.
    ''' </summary>
    <Fact>
    Public Sub SoapException_IsCutAt500Characters()
        Dim loEx As New R_Exception
        loEx.Add("1", New String("x"c, 600))
        Dim loSoap = Assert.Throws(Of SoapException)(Sub() loEx.ConvertAndThrowToSOAPExceptionIfErrors())
        Assert.Equal(500, loSoap.Message.Length)
    End Sub
End Class
