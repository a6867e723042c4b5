' The tests share the site's database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A user of the site that start.sh started (SITE_URL, else http://127.0.0.1:8080), and the site's database.</summary>
Public Class Site
    Public Shared ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
    Private ReadOnly m_Cookies As New CookieContainer
    Public Address As String

    Public Shared Function SignedIn(ByVal sHoCode As String) As Site
        Dim objSite As New Site
        objSite.Open("/SignIn.aspx?UserCode=TESTER&HoCode=" & sHoCode & "&ReturnUrl=/Radiology/ErrorForm.aspx")
        Return objSite
    End Function

    Public Function Open(ByVal sPath As String) As String
        Return Send(Url & sPath, Nothing)
    End Function

    ''' <summary>Posts the page back as its form does, with its hidden inputs, the event's target and the fields given (name, value, ...).</summary>
    Public Function PostBack(ByVal sHtml As String, ByVal sEventTarget As String, ByVal ParamArray arrFields() As String) As String
        Dim dicValues As New Dictionary(Of String, String)
        For Each mInput As Match In Regex.Matches(sHtml, "<input [^>]*>")
            Dim mName As Match = Regex.Match(mInput.Value, "name=""([^""]*)""")
            If mName.Success Then dicValues(mName.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(mInput.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        dicValues("__EVENTTARGET") = sEventTarget
        For i As Integer = 0 To arrFields.Length - 1 Step 2
            dicValues(arrFields(i)) = arrFields(i + 1)
        Next
        Return Send(Address, String.Join("&", dicValues.Select(Function(kv) kv.Key & "=" & Uri.EscapeDataString(kv.Value))))
    End Function

    Private Function Send(ByVal sAddress As String, ByVal sForm As String) As String
        Dim objRequest As HttpWebRequest = CType(WebRequest.Create(sAddress), HttpWebRequest)
        objRequest.CookieContainer = m_Cookies
        If sForm IsNot Nothing Then
            objRequest.Method = "POST"
            objRequest.ContentType = "application/x-www-form-urlencoded"
            Using objWriter As New IO.StreamWriter(objRequest.GetRequestStream())
                objWriter.Write(sForm)
            End Using
        End If
        Using objResponse As WebResponse = objRequest.GetResponse(), objReader As New IO.StreamReader(objResponse.GetResponseStream())
            Address = objResponse.ResponseUri.ToString()
            Return objReader.ReadToEnd()
        End Using
    End Function

    ''' <summary>The text inside the element with this id.</summary>
    Public Shared Function Text(ByVal sHtml As String, ByVal sId As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(sHtml, "id=""" & sId & """[^>]*>([^<]*)<").Groups(1).Value).Trim()
    End Function

    ''' <summary>The times that End at offers.</summary>
    Public Shared Function EndAt(ByVal sHtml As String) As String()
        Return Regex.Matches(sHtml, "<option[^>]*>([^<]*)</option>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Public Shared Function Query(ByVal sSql As String) As DataTable
        Dim dt As New DataTable
        Using da As New NpgsqlDataAdapter(sSql, "Host=127.0.0.1;Port=5432;Database=cas;Username=cas;Password=cas")
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>Removes the blocks of the dates that the tests use.</summary>
    Public Shared Sub ClearBlocks()
        Query("DELETE FROM EQ_BLOCK WHERE EQ_BLOCK_DATE IN ('2013-02-18', '2013-02-19')")
    End Sub
End Class
