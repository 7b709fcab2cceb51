' Extracts a user ID from an encrypted request value named hfData and refuses to accept a payload
' twice. GetUserID collects the vFramework cookie, hfData and the client address and passes them
' to ValidateCookieData. That function checks the decrypted payload's fields, address and age, and
' then checks the ASP.NET cache and the cookie for earlier use. On success the cookie is rebuilt
' from its recent entries plus the new payload and returned for a year.
Imports System.Web
Public Class vFramework

    Private Function ValidateCookieData(ByRef pCookieData As String, ByVal pQryStringData As String, ByVal pIPAdd As String) As String
        ' Component: vFramework.dll
        ' Version: 1.0
        ' Summary: Takes cookie value and Query string value, checks their validity before returning any values
        ' Parameters:
        '             pCookieData (IN | OUT)
        '             pQryStringData (IN)
        '             pIPAdd (IN)
        ' Return Value:Returns a Valid value as an USerID, or returns nothing
        Dim lb_Split As Boolean
        Dim lst_Varb() As String
        Dim lst_Sec() As String
        Dim lst_ThrdQry() As String
        Dim oE As New clsFunctions
        Dim my_Cookie As String
        Dim my_3Decrypt As String
        Dim llp_i As Integer
        Dim llp2_i As Integer

        Try

            my_3Decrypt = oE.Decrypt3Des(pQryStringData, clsFunctions.eSoftware.swABB)
            ' Four ^-separated fields are required: 0 is the returned user ID, 1 a timestamp, 2 a
            ' value matched against cookie entries, 3 the client address.
            lst_ThrdQry = Split(my_3Decrypt, "^")

            If my_3Decrypt.Trim = "" Then
                My.Computer.FileSystem.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "ErrorLog.txt", "Data String Empty", True)
                ValidateCookieData = ""
                Exit Function
            End If

            If lst_ThrdQry.Length <> 4 Then
                My.Computer.FileSystem.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "ErrorLog.txt", "Invalid Data Lenght", True)
                ValidateCookieData = ""
                Exit Function
            End If

            If lst_ThrdQry(3) <> pIPAdd Then
                My.Computer.FileSystem.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "ErrorLog.txt", "IP Mismatch", True)
                ValidateCookieData = ""
                Exit Function
            End If

            Dim dt_Time As DateTime
            Dim prefix As String
            prefix = String.Empty
            dt_Time = CDate(lst_ThrdQry(1))
            ' DateDiff counts minute boundaries crossed, so a stamp of 10:00:59 checked at
            ' 10:03:00 counts 3 and is rejected, while a future stamp gives a negative difference
            ' and passes.
            If DateDiff(DateInterval.Minute, dt_Time, Now) > 2 Then
                My.Computer.FileSystem.WriteAllText(AppDomain.CurrentDomain.BaseDirectory & "ErrorLog.txt", "Date/Time Mismatch", True)
                ValidateCookieData = ""
                Exit Function
            End If

            ' Cache.Add returns the existing item when the key is present, so a repeated payload
            ' is rejected. The entry lasts three minutes past the later of the timestamp and now,
            ' longer than the two-minute window, and NotRemovable prevents early eviction.
            If HttpRuntime.Cache.Add("vFramework^" & my_3Decrypt, True, Nothing, If(dt_Time > Now, dt_Time, Now).AddMinutes(3), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing) IsNot Nothing Then
                ValidateCookieData = ""
                Exit Function
            End If

            If pCookieData.Trim <> "" Then
                my_Cookie = oE.Decrypt3Des(pCookieData, clsFunctions.eSoftware.swABB)

                lst_Varb = Split(my_Cookie, "|")

                ' A cookie entry whose third field equals the payload's rejects the request; an
                ' entry with fewer than three fields raises an index error.
                For llp_i = 0 To lst_Varb.Length - 1
                    lst_Sec = Split(lst_Varb(llp_i), "^")
                    If lst_Sec(2) = lst_ThrdQry(2) Then
                        lb_Split = True
                        Exit For
                    End If
                Next

                If lb_Split Then
                    ValidateCookieData = ""
                    Exit Function
                End If

                ' With entries A one minute old and B five minutes old, a new payload C leaves the
                ' cookie as A|C.
                For llp2_i = 0 To lst_Varb.Length - 1
                    lst_Sec = Split(lst_Varb(llp2_i), "^")
                    If DateDiff(DateInterval.Minute, CDate(lst_Sec(1)), Now) <= 2 Then
                        prefix = prefix & IIf(prefix.Trim <> "", "|", "") & lst_Varb(llp2_i)
                    End If
                Next
            End If

            pCookieData = oE.Encrypt3Des(prefix & IIf(prefix.Trim <> "", "|", "") & my_3Decrypt, clsFunctions.eSoftware.swABB)

            ValidateCookieData = lst_ThrdQry(0)

        Catch ex As Exception
            Throw ex
        Finally
            oE = Nothing
        End Try
    End Function
    Public Function GetUserID(ByRef pWebReq As HttpRequest, ByRef pWebResp As HttpResponse, pServer As HttpServerUtility) As String
        ' Component: vFramework.dll
        ' Version: 1.0
        ' Summary: Takes cookie value and QS value, passes them to ValidateCookieData function
        ' Parameters:
        '             pWebReq (IN )
        '             pWebResp (IN | OUT )
        '             pServer (IN )
        ' Return Value:Returns a Valid value as an USerID, or returns nothing
        Dim lsCookie As String
        Dim lsIP As String
        Dim lsRet As String
        Dim myCookie As HttpCookie

        lsCookie = String.Empty
        lsIP = pWebReq.ServerVariables.Item("REMOTE_ADDR")

        Try

            If pWebReq.Cookies.Item("vFramework") IsNot Nothing Then
                lsCookie = pServer.HtmlEncode(pWebReq.Cookies.Item("vFramework").Value)
            End If

            ' The HttpRequest indexer searches query string, form, cookies and server variables.
            If pWebReq("hfData") Is Nothing Then
                Return ""
            End If

            lsRet = ValidateCookieData(lsCookie, pWebReq("hfData").ToString, lsIP)

            ' Rejected requests leave the client's cookie unchanged.
            If lsRet.Trim <> "" Then
                myCookie = New HttpCookie("vFramework")
                myCookie.Expires = DateTime.Now.AddYears(1)
                myCookie.Value = lsCookie
                pWebResp.Cookies.Add(myCookie)
            End If

            Return lsRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
