Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Turns query-string pairs into SQL text, a stored-procedure call or a filtered query string, and
''' fills list controls from a query. Only keys prefixed C_, L_, N_ or S_ are used, in any letter
''' case: C_ means equality, L_ contains, N_ numeric equality and S_ starts-with.
''' </summary>
Public Class QueryString

#Region "Private Variables"
    ''' <summary>
    ''' Holds the text returned by the last call to ReturnParameterStatement, ReturnQueryString or
    ''' ReturnWhereStatement, which Sql exposes.
    ''' </summary>
    Private m_Sql As String

#End Region

#Region "Properties"

    Public ReadOnly Property Sql() As String
        Get
            Return m_Sql
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds the WHERE query from the request's query string and, when sortText is not empty,
    ''' appends it as given after ORDER BY.
    ''' </summary>
    Public Function PrepareSql(ByVal sqlRequest As HttpRequest, ByVal tableName As String, ByVal sortText As String) As String
        Dim txtSql As String

        txtSql = Me.ReturnWhereStatement(sqlRequest.QueryString, tableName)
        If Len(sortText) > 0 Then
            txtSql = txtSql & " ORDER BY " & sortText
        End If

        Return txtSql
    End Function
    ''' <summary>
    ''' Same as above, but for any NameValueCollection instead of a request.
    ''' </summary>
    Public Function PrepareSql(ByVal sqlCollection As System.Collections.Specialized.NameValueCollection, ByVal tableName As String, ByVal sortText As String) As String
        Dim txtSql As String

        txtSql = Me.ReturnWhereStatement(sqlCollection, tableName)
        If Len(sortText) > 0 Then
            txtSql = txtSql & " ORDER BY " & sortText
        End If

        Return txtSql
    End Function
    Public Function ReturnParameterStatement(ByVal queryCol As System.Collections.Specialized.NameValueCollection, ByVal tableName As String) As String
        Dim intPair As Integer
        Dim strQueryItem As String
        Dim strQueryText As String
        ' Needs a running web request, since HttpContext.Current supplies the server utility used
        ' for decoding.
        Dim objServer As HttpServerUtility = HttpContext.Current.Server
        Dim strSql As String = "EXEC " & tableName & " "

        For intPair = 0 To queryCol.Count - 1
            strQueryItem = queryCol.GetKey(intPair)
            strQueryText = objServer.UrlDecode(queryCol.Get(queryCol.GetKey(intPair)))
            Select Case Mid(strQueryItem, 1, 2).ToUpper(CultureInfo.CurrentCulture)
                Case "C_"
                    strSql = strSql & "@" & Regex.Replace(Mid(strQueryItem, 3), "[^\w]", "") & " = '" & Replace(strQueryText, "'", "''") & "', "
                Case "L_"
                    strSql = strSql & "@" & Regex.Replace(Mid(strQueryItem, 3), "[^\w]", "") & " = '%" & Replace(strQueryText, "'", "''") & "%', "
                Case "N_"
                    ' N_ values that are not numeric are quoted like C_ values instead of being
                    ' inserted bare.
                    If IsNumeric(strQueryText) Then
                        strSql = strSql & "@" & Regex.Replace(Mid(strQueryItem, 3), "[^\w]", "") & " = " & strQueryText & ", "
                    Else
                        strSql = strSql & "@" & Regex.Replace(Mid(strQueryItem, 3), "[^\w]", "") & " = '" & Replace(strQueryText, "'", "''") & "', "
                    End If
                Case "S_"
                    strSql = strSql & "@" & Regex.Replace(Mid(strQueryItem, 3), "[^\w]", "") & " = '" & Replace(strQueryText, "'", "''") & "%', "
            End Select
        Next
        ' Drops the separator left after the last parameter.
        If strSql.EndsWith(", ") Then
            strSql = Mid(strSql, 1, Len(strSql) - 2).Trim
        End If

        m_Sql = strSql.Trim

        objServer = Nothing

        Return m_Sql
    End Function
    ''' <summary>
    ''' Rebuilds a query string holding only the prefixed keys, each value decoded and then
    ''' re-encoded, so C_Name=a b and X=1 give C_Name=a+b. Taking Mid from position 2 cuts off the
    ''' leading &amp; of the first pair, and with no prefixed keys the result is an empty string.
    ''' </summary>
    Public Function ReturnQueryString(ByVal queryCol As System.Collections.Specialized.NameValueCollection) As String
        Dim intPair As Integer
        Dim strQueryItem As String
        Dim strQueryText As String
        Dim objServer As HttpServerUtility = HttpContext.Current.Server
        Dim strSql As String = ""
        For intPair = 0 To queryCol.Count - 1
            strQueryItem = queryCol.GetKey(intPair)
            strQueryText = objServer.UrlDecode(queryCol.Get(queryCol.GetKey(intPair)))
            Select Case Mid(strQueryItem, 1, 2).ToUpper(CultureInfo.CurrentCulture)
                Case "C_"
                    strSql = strSql & "&" & strQueryItem & "=" & objServer.UrlEncode(strQueryText)
                Case "L_"
                    strSql = strSql & "&" & strQueryItem & "=" & objServer.UrlEncode(strQueryText)
                Case "N_"
                    strSql = strSql & "&" & strQueryItem & "=" & objServer.UrlEncode(strQueryText)
                Case "S_"
                    strSql = strSql & "&" & strQueryItem & "=" & objServer.UrlEncode(strQueryText)
            End Select
        Next

        m_Sql = Mid(strSql.Trim, 2)

        objServer = Nothing

        Return m_Sql
    End Function
    ''' <summary>
    ''' Builds SELECT * FROM table WHERE (...), joining one bracketed-column condition per prefixed
    ''' key with AND. Closing brackets in names and quotes in values are doubled. For example,
    ''' C_Name=Ann and S_City=Sa give WHERE ([Name] = 'Ann' AND [City] LIKE 'Sa%').
    ''' </summary>
    Public Function ReturnWhereStatement(ByVal queryCol As System.Collections.Specialized.NameValueCollection, ByVal tableName As String) As String
        Dim intPair As Integer
        Dim strQueryItem As String
        Dim strQueryText As String
        Dim objServer As HttpServerUtility = HttpContext.Current.Server
        Dim strSql As String = "SELECT * FROM " & tableName & " WHERE ("

        For intPair = 0 To queryCol.Count - 1
            strQueryItem = queryCol.GetKey(intPair)
            strQueryText = objServer.UrlDecode(queryCol.Get(queryCol.GetKey(intPair)))
            Select Case Mid(strQueryItem, 1, 2).ToUpper(CultureInfo.CurrentCulture)
                Case "C_"
                    strSql = strSql & "[" & Mid(strQueryItem, 3).Replace("]", "]]") & "] = '" & strQueryText.Replace("'", "''") & "' AND "
                Case "L_"
                    strSql = strSql & "[" & Mid(strQueryItem, 3).Replace("]", "]]") & "] LIKE '%" & strQueryText.Replace("'", "''") & "%' AND "
                Case "N_"
                    If IsNumeric(strQueryText) Then
                        strSql = strSql & "[" & Mid(strQueryItem, 3).Replace("]", "]]") & "] = " & strQueryText & " AND "
                    Else
                        strSql = strSql & "[" & Mid(strQueryItem, 3).Replace("]", "]]") & "] = '" & Replace(strQueryText, "'", "''") & "' AND "
                    End If
                Case "S_"
                    strSql = strSql & "[" & Mid(strQueryItem, 3).Replace("]", "]]") & "] LIKE '" & strQueryText.Replace("'", "''") & "%' AND "
            End Select
        Next

        ' Removes the final " AND ", five characters, left after the last condition.
        If InStr(strSql, " AND ") > 0 Then
            strSql = Mid(strSql, 1, Len(strSql) - 5).Trim
        End If

        strSql = strSql & ")"

        ' With no usable keys the text holds WHERE (), so the plain SELECT without a filter is
        ' returned instead.
        If InStr(strSql, "WHERE ()") > 0 Then
            strSql = "SELECT * FROM " & tableName
        End If

        m_Sql = strSql.Trim

        Return m_Sql
    End Function

    ''' <summary>
    ''' Runs sql on the ConnStr connection from the app settings and adds one ListItem per row to
    ''' combo01. combo01 is late bound and needs an Items collection of ListItems. field01 gives the
    ''' value and field02 the text; when field02 is empty, field01 fills both. Afterwards, every
    ''' item whose value equals defaultValue is marked selected.
    ''' </summary>
    Public Sub ComboOptions(ByVal sql As String, ByVal field01 As String, ByVal field02 As String, ByVal combo01 As Object, ByVal defaultValue As String)
        Dim objCmd As SqlClient.SqlCommand
        Dim record As SqlClient.SqlDataReader
        Dim cnx As New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("ConnStr"))
        Dim objCbo As System.Web.UI.WebControls.ListItem

        objCmd = New SqlClient.SqlCommand(sql, cnx)
        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = sql
        cnx.Open()
        ' CloseConnection makes record.Close also close cnx.
        record = objCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Dim MoreData As Boolean = True
        Dim iCounter As Long

        While MoreData = True
            MoreData = record.Read()
            If MoreData = False Then Exit While

            objCbo = New System.Web.UI.WebControls.ListItem

            If field02 <> "" Then

                If Not IsDBNull(record.Item(field01)) Then
                    objCbo.Value = record.Item(field01)
                End If

                ' A null field02 leaves Text unset, so only the value from field01 is kept.
                If Not IsDBNull(record.Item(field02)) Then
                    objCbo.Text = record.Item(field02)
                Else
                    If Not IsDBNull(record.Item(field01)) Then
                        objCbo.Value = record.Item(field01)
                    End If
                End If

            Else

                If Not IsDBNull(record.Item(field01)) Then
                    objCbo.Value = record.Item(field01)
                    objCbo.Text = record.Item(field01)
                End If

            End If

            combo01.Items.Add(objCbo)
            objCbo = Nothing
        End While
        record.Close()


        If defaultValue <> "" Then
            For iCounter = 0 To combo01.Items.Count - 1
                If combo01.Items(iCounter).Value = defaultValue Then
                    combo01.Items(iCounter).Selected = True

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one item whose text and value are both nameText.
    ''' </summary>
    Public Sub AddComboValue(ByVal combo01 As System.Web.UI.WebControls.DropDownList, ByVal nameText As String)
        Dim objCbo As New System.Web.UI.WebControls.ListItem(nameText, nameText)

        combo01.Items.Add(objCbo)
        objCbo = Nothing
    End Sub

    ''' <summary>
    ''' Adds one item with separate display text and value.
    ''' </summary>
    Public Sub AddComboValue(ByVal combo01 As System.Web.UI.WebControls.DropDownList, ByVal nameText As String, ByVal valueText As String)
        Dim objCbo As New System.Web.UI.WebControls.ListItem(nameText, valueText)

        combo01.Items.Add(objCbo)
        objCbo = Nothing
    End Sub


End Class
