' Wraps REST calls to the mail console made through a MailUpClient: each function builds a URL
' from ConsoleEndpoint, calls CallMethod, parses the JSON reply with JavaScriptSerializer, and
' turns the reply's Items array into an id-to-name dictionary or a status value. The ids pass from
' one function to the next: list ids from LoadUserList or LoadConsoleList feed the template, group
' and mail calls, and group ids from LoadGroups or CreateNewGroup feed AddRecipientsToGroup,
' LoadRecipientGroup and CreateNewMail. Most functions catch every exception and return whatever
' they had built so far. Calls block the caller, and PausaProgram keeps Windows Forms messages
' flowing while it waits.
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Data
Imports BusinessMail.Entity
Imports BusinessMail.MailUp
Imports System.Resources
Public Class MailUpMethod
    Public Shared mDynamicFields As New BusinessMail.Entity.EmailDynamicFieldDTO
    Public Shared mListDynamicField As New List(Of BusinessMail.Entity.EmailDynamicFieldDTO)()

    ''' <summary>
    ''' GETs the user's lists and maps each item's idList to its Name. If mInstance is Nothing, an
    ''' empty dictionary comes back. If the reply is not JSON, lacks Items, or repeats an id, the
    ''' exception is swallowed and the caller gets the entries added before the failure.
    ''' </summary>
    Public Shared Function LoadUserList(ByVal mInstance As MailUp.MailUpClient) As Dictionary(Of Integer, String)
        Dim mUserDict As New Dictionary(Of Integer, String)
        Dim mListOfIDs As New List(Of Integer)
        Try
            'load list
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/User/Lists"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                For Each obj2 As Dictionary(Of String, Object) In Array
                    mListOfIDs.Add(Integer.Parse(obj2("idList").ToString()))
                    ' The key is the raw Object from the JSON, which VB converts to Integer.
                    ' Dictionary.Add throws on a repeated idList, and that ends the loop.
                    mUserDict.Add(obj2("idList"), obj2("Name").ToString())
                Next

            End If
        Catch ex As Exception
        End Try
        Return mUserDict
    End Function

    ''' <summary>
    ''' Keeps only the messages of list mIdList whose Subject starts with mFiltroSubject, ignoring
    ''' case. For example, the filter "news" keeps "Newsletter May" but not "My news". An empty
    ''' filter keeps every message. A Nothing filter throws, which is swallowed and yields an empty
    ''' dictionary.
    ''' </summary>
    Public Shared Function LoadTemplateMail(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mFiltroSubject As String) As Dictionary(Of Integer, String)
        Dim mTemplateDict As New Dictionary(Of Integer, String)
        Try
            'load list
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Emails?PageSize=0&PageNumber=0"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                For Each obj2 As Dictionary(Of String, Object) In Array
                    If obj2("Subject").ToString().ToLower().StartsWith(mFiltroSubject.ToLower()) Then
                        Dim mkey As Integer = Integer.Parse(obj2("idMessage").ToString())
                        mTemplateDict.Add(obj2("idMessage"), obj2("Subject").ToString())
                    End If
                Next

            End If
        Catch ex As Exception
        End Try
        Return mTemplateDict
    End Function

    ''' <summary>
    ''' Returns the Content field of one message of the list. An empty string comes back both when
    ''' the client is missing and when any step fails, so the caller cannot tell a failure from an
    ''' empty body.
    ''' </summary>
    Public Shared Function PreviewTemplate(ByVal m_Instance As MailUp.MailUpClient, ByVal m_idList As Integer, ByVal m_idMail As Integer) As String
        Dim mHtmlCode As String = ""
        Try
            'load Nel template deve essere attivo il flag : "Display online"
            If m_Instance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = m_Instance.ConsoleEndpoint & "/Console/List/" & CStr(m_idList) & "/Email/" & CStr(m_idMail)
                Ris = m_Instance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                mHtmlCode = MyDic1("Content").ToString()
            End If

        Catch ex As Exception
        End Try
        Return mHtmlCode
    End Function

    ''' <summary>
    ''' Uses the same case-insensitive prefix filter as LoadTemplateMail, applied here to group
    ''' names, and maps each kept idGroup to its Name.
    ''' </summary>
    Public Shared Function LoadGroups(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mFilterGroups As String) As Dictionary(Of Integer, String)
        Dim mGroupsDict As New Dictionary(Of Integer, String)
        Try
            'load groups
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Groups"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                For Each obj2 As Dictionary(Of String, Object) In Array
                    If obj2("Name").ToString().ToLower().StartsWith(mFilterGroups.ToLower()) Then
                        Dim mkey As Integer = Integer.Parse(obj2("idGroup").ToString())
                        mGroupsDict.Add(obj2("idGroup"), obj2("Name").ToString())
                    End If

                Next
            End If
        Catch ex As Exception
        End Try
        Return mGroupsDict
    End Function

    ''' <summary>
    ''' POSTs a new deletable group whose Name and Notes are both mGroupName, escaped by JsonText.
    ''' It then finds the new id by re-reading the list's groups instead of reading the POST reply.
    ''' It returns -1 if no group matches or if any call or parse fails.
    ''' </summary>
    Public Shared Function CreateNewGroup(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mGroupName As String) As Integer
        Dim mIDGroup As Integer = -1
        Try
            'load groups
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Group"
                Js = "{""Deletable"":true,""Name"":""" & JsonText(mGroupName) & """,""Notes"":""" & JsonText(mGroupName) & """}"

                Ris = mInstance.CallMethod(Url, "POST", Js, mailup.ContentType.Json)
                ' If the POST reply is not valid JSON, this throws and skips the lookup, so the
                ' function returns -1.
                Dim ser = New JavaScriptSerializer().DeserializeObject(Ris)

                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Groups"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                For Each obj2 As Dictionary(Of String, Object) In Array.Cast(Of Dictionary(Of String, Object))()
                    Dim mName = obj2("Name")
                    ' String.Equals(Object) is case-sensitive and is true only for a String with
                    ' the same characters. If several groups share the name, the first one listed
                    ' wins.
                    If mGroupName.Equals(mName) Then
                        mIDGroup = Integer.Parse(obj2("idGroup").ToString())
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return mIDGroup
    End Function

    ''' <summary>
    ''' Sends DELETE for the group. It always returns an empty string, whether the call succeeded or
    ''' failed.
    ''' </summary>
    Public Shared Function DeleteNewGroup(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mIDGroup As Integer) As String
        Try
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Group/" & CStr(mIDGroup)
                Ris = mInstance.CallMethod(Url, "DELETE", Nothing, mailup.ContentType.Json)
                Dim ser = New JavaScriptSerializer().DeserializeObject(Ris)


            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Builds a JSON array of recipients by string concatenation, POSTs it to the group's
    ''' Recipients endpoint, reads the reply as an import id, fetches that import, and then blocks
    ''' for 10 seconds. It returns the fixed check message after that fetch, or an empty string if
    ''' any step threw.
    ''' </summary>
    Public Shared Function AddRecipientsToGroup(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mGroupID As Integer, ByVal mRecipientList As List(Of EmailRecipientInfo.EmailInfo)) As String
        Dim mRisult As String = ""
        Try
            'load recipients
            If mInstance IsNot Nothing Then
                Dim Ris As String
                Dim Url As String = ""
                Dim Js As String

                Url = mInstance.ConsoleEndpoint & "/Console/Recipient/DynamicFields"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)

                Url = mInstance.ConsoleEndpoint & "/Console/Group/" & mGroupID.ToString() & "/Recipients"
                Dim mElenco As String = ""
                mElenco += "["

                For Each m As EmailRecipientInfo.EmailInfo In mRecipientList
                    If m.EmailAddress.Contains(";") Then
                        Dim mSear() As String = m.EmailAddress.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                        For Each su1 As String In mSear
                            ' Field 1 (FirstName) is DescriName when it is not blank, otherwise
                            ' Name. Field 2 (LastName) is Name. Field 3 (Company) is Azienda.
                            ' Names go through JsonText, while the address only goes through Trim.
                            mElenco += "{""Email"":""" & su1.Trim() & """,""Fields"":[{""Description"":""FirstName"",""Id"":1,""Value"":""" & JsonText(If(m.DescriName.Trim.Length > 0, m.DescriName.Trim(), m.Name.Trim())) & """},{""Description"":""LastName"",""Id"":2,""Value"":""" & JsonText(If(m.Name.Trim.Length > 0, m.Name.Trim(), "")) & """},{""Description"":""Company"",""Id"":3,""Value"":""" & JsonText(m.Azienda.Trim()) & """}],""MobileNumber"":"""",""MobilePrefix"":"""",""Name"":""" & JsonText(m.DescriName.Trim()) & """},"
                        Next
                    Else
                        mElenco += "{""Email"":""" & m.EmailAddress.Trim() & """,""Fields"":[{""Description"":""FirstName"",""Id"":1,""Value"":""" & JsonText(If(m.DescriName.Trim.Length > 0, m.DescriName.Trim(), m.Name.Trim())) & """},{""Description"":""LastName"",""Id"":2,""Value"":""" & JsonText(If(m.Name.Trim.Length > 0, m.Name.Trim(), "")) & """},{""Description"":""Company"",""Id"":3,""Value"":""" & JsonText(m.Azienda.Trim()) & """}],""MobileNumber"":"""",""MobilePrefix"":"""",""Name"":""" & JsonText(m.DescriName.Trim()) & """},"
                    End If
                Next
                ' Drops the trailing comma left by the last entry. With an empty recipient list,
                ' this removes the "[" instead, so the payload becomes just "]".
                mElenco = mElenco.Substring(0, mElenco.Length - 1)

                mElenco += "]"
                ' Removes every LF and CR character from the whole payload, including any that sit
                ' inside field values.
                Dim mTmp As String = mElenco.Replace(Convert.ToChar(10), "").Replace(Convert.ToChar(13), "")
                Dim mIDImport As Integer = 0
                ' The POST reply must be a bare integer. Anything else throws here, and the
                ' function then returns an empty string.
                mIDImport = Integer.Parse(mInstance.CallMethod(Url, "POST", mTmp, mailup.ContentType.Json))

                Url = mInstance.ConsoleEndpoint & "/Console/Import/" & mIDImport.ToString()
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                System.Threading.Thread.Sleep(10000)

                mRisult += "Check the import result - OK"
            End If
        Catch ex As Exception
        End Try
        Return mRisult
    End Function
    Public Shared Function LoadRecipientGroup(ByVal mInstance As MailUp.MailUpClient, ByVal mIdGroup As Integer) As Dictionary(Of Integer, String)
        Dim mRecipDict As New Dictionary(Of Integer, String)
        Try
            'load recipients
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)

                Url = mInstance.ConsoleEndpoint & "/Console/Group/" & CStr(mIdGroup) & "/Recipients"
                Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                mRecipDict.Add(0, "Select/Deselect All")

                For Each obj2 As Dictionary(Of String, Object) In Array
                    mRecipDict.Add(obj2("idRecipient"), obj2("Email").ToString())
                Next
            End If
        Catch ex As Exception
        End Try
        Return mRecipDict
    End Function

    ''' <summary>
    ''' Creates a message on the list, sends it to group mIdGroup, and makes it visible online,
    ''' pausing 5 seconds before, during and after creation. The returned list records each stage. A
    ''' full success gives {"ok", "ok", send reply, new id}. If creation fails, it gives {creation
    ''' error, "not generated" error}. If mInstance is Nothing, it gives an empty list after the
    ''' first pause.
    ''' </summary>
    Public Shared Function CreateNewMail(ByVal mInstance As MailUp.MailUpClient, ByVal mIdList As Integer, ByVal mIdMail As Integer, ByVal mIdGroup As Integer, ByVal mSubject As String, ByVal mBodyHtml As String, ByVal mTemplateName As String, ByVal mSelectionMode As String) As List(Of String)
        Dim mRisultList As New List(Of String)
        Dim mIdNewMessaggio As Integer = 0

        PausaProgram(5)
        If mInstance IsNot Nothing Then
            Dim Ris As String = ""
            Dim Url As String = ""
            Dim Js As String = ""
            Dim ObjQues As New Dictionary(Of String, Object)

            Try
                Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Email"

                Dim mEmail As New EmailMessageItemDTO
                mEmail.Subject = mSubject
                mEmail.idList = mIdList
                mEmail.Content = mBodyHtml
                mEmail.Embed = False
                mEmail.IsConfirmation = False
                mEmail.Fields = New List(Of EmailDynamicFieldDTO)
                ' Notes stores the template name and the selection mode joined by " - ".
                mEmail.Notes = mTemplateName & " - " & mSelectionMode
                mEmail.Tags = New List(Of EmailTagDTO)
                ' Turns on link tracking for the http, https and news protocols, with no custom
                ' parameters.
                mEmail.TrackingInfo = New EmailTrackingInfoDTO With {.CustomParams = "", .Enabled = True, .Protocols = New List(Of String) From {"http", "https", "news"}}
                PausaProgram(5)
                Dim m_objser As New System.Web.Script.Serialization.JavaScriptSerializer()
                Dim m_mex As String = m_objser.Serialize(mEmail)

                Ris = mInstance.CallMethod(Url, "POST", m_mex, mailup.ContentType.Json)
                'Attenzione: In Ris ho Id Messaggio
                If Ris.Length = 0 Then
                    Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Emails"
                    Ris = mInstance.CallMethod(Url, "GET", Nothing, mailup.ContentType.Json)
                    Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                    Dim Array() As Object = MyDic1("Items")
                    Dim mUltimoId As Integer = -1
                    For Each obj2 As Dictionary(Of String, Object) In Array
                        If obj2("Subject").ToString() = mSubject.Trim() Then
                            Dim myId = obj2("idMessage")
                            mUltimoId = Integer.Parse(obj2("idMessage").ToString())
                            Exit For
                        End If
                    Next
                    mIdNewMessaggio = mUltimoId
                Else
                    ' Otherwise the reply is a JSON object, and its idMessage becomes the new id.
                    mIdNewMessaggio = Integer.Parse(CType(New JavaScriptSerializer().DeserializeObject(Ris), Dictionary(Of String, Object))("idMessage").ToString())
                End If

                mRisultList.Add("ok")
            Catch ex As Exception
                mRisultList.Add("Errore in Creazione mailing List: " & ex.Message)
            End Try

            PausaProgram(5)
            Try
                'Eseguo invio 
                If mIdNewMessaggio > 0 Then
                    Url = mInstance.ConsoleEndpoint & "/Console/Group/" & CStr(mIdGroup) & "/Email/" & CStr(mIdNewMessaggio) & "/Send"

                    Ris = mInstance.CallMethod(Url, "POST", Nothing, mailup.ContentType.Json)
                    mRisultList.Add("ok")
                    mRisultList.Add(Ris)

                    Url = mInstance.ConsoleEndpoint & "/Console/List/" & CStr(mIdList) & "/Email/" & CStr(mIdNewMessaggio) & "/OnlineVisibility"
                    ' The PUT body is the JSON literal true. If this call throws after Send
                    ' succeeded, the list holds "ok", "ok" and the send reply, followed by the
                    ' error, with no id.
                    Ris = mInstance.CallMethod(Url, "PUT", "true", mailup.ContentType.Json)
                    mRisultList.Add(CStr(mIdNewMessaggio))
                Else
                    mRisultList.Add("Errore in Invio Mail al Server: la mail non è stata generata correttamente. Riprovare!")

                End If

            Catch ex As Exception
                mRisultList.Add("Errore in Invio Mail al Server: " & ex.Message)

            End Try
        End If
        Return mRisultList
    End Function

    ''' <summary>
    ''' Returns a table with one row per §...§ span found in m_HtmlCode. Only the third column,
    ''' "Testo personalizzato", is editable, and it starts empty for the user to fill. The columns
    ''' are added before the scan, so a Nothing m_HtmlCode still returns the empty four-column
    ''' table.
    ''' </summary>
    Public Shared Function ExtractCustomFields(ByVal m_HtmlCode As String, ByVal m_Start_Filter As String, ByVal m_End_Filter As String) As DataTable
        Dim mNewListCustomField As New List(Of String)
        Dim mNewTable As New DataTable()
        Try


            'Estraggo tutte le stringhe comprese tra § e §
            Dim mPattern As String = "(§(.+?)§)"
            mNewTable.Columns.Add("Html Code")
            mNewTable.Columns.Add("Testo originale")
            mNewTable.Columns.Add("Testo personalizzato")
            mNewTable.Columns.Add("Testo originale non formattato")
            mNewTable.Columns.Item(0).ReadOnly = True
            mNewTable.Columns.Item(1).ReadOnly = True
            mNewTable.Columns.Item(2).ReadOnly = False
            mNewTable.Columns.Item(3).ReadOnly = True

            Dim mAppoggio As String = ""
            Dim mAppoggio2 As String = ""
            For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(m_HtmlCode, mPattern)
                mAppoggio = m.Groups(1).Value.ToString()
                mAppoggio2 = m.Groups(1).Value.ToString()
                ' Strips the "§|" and "|§" markers, so "§|Nome|§" shows as "Nome". Group 1
                ' includes the § signs, so the first and last columns both hold the full span.
                mAppoggio = mAppoggio.Replace("§|", "")
                mAppoggio = mAppoggio.Replace("|§", "")
                mNewTable.Rows.Add(New String() {m.Groups(1).Value.ToString(), mAppoggio, "", mAppoggio2})
            Next
        Catch ex As Exception

        End Try
        Return mNewTable
    End Function

    ''' <summary>
    ''' With an empty mCodAzienda, all console lists are fetched. Otherwise only lists whose Name
    ''' equals the code are fetched, newest idList first, with the code placed in the URL without
    ''' encoding. A Nothing code throws, and the exception is swallowed.
    ''' </summary>
    Public Shared Function LoadConsoleList(ByVal mInstance As MailUp.MailUpClient, ByVal mCodAzienda As String) As Dictionary(Of Integer, String)
        Dim mUserDict As New Dictionary(Of Integer, String)
        Try
            'load list
            If mInstance IsNot Nothing Then
                Dim Ris As String = ""
                Dim Url As String = ""
                Dim Js As String = ""
                Dim ObjQues As New Dictionary(Of String, Object)
                If mCodAzienda.Length > 0 Then
                    Url = mInstance.ConsoleEndpoint & "/Console/List?filterby=""Name==%27" & mCodAzienda & "%27""&orderby=""idList+desc"
                Else
                    Url = mInstance.ConsoleEndpoint & "/Console/List"
                End If
                Ris = mInstance.CallMethod(Url, "GET", Nothing, ContentType.Json)
                Dim MyDic1 As Dictionary(Of String, Object) = New JavaScriptSerializer().DeserializeObject(Ris)
                Dim Array() As Object = MyDic1("Items")
                For Each obj2 As Dictionary(Of String, Object) In Array
                    ' The key is read as "IdList" with a capital I, unlike LoadUserList. The
                    ' deserialized dictionary is case-sensitive, so this lookup depends on the
                    ' reply's exact spelling.
                    mUserDict.Add(obj2("IdList"), obj2("Name").ToString())
                Next

            End If
        Catch ex As Exception
        End Try
        Return mUserDict
    End Function

    ''' <summary>
    ''' Busy-waits until the local clock passes now plus pSecondi, calling DoEvents on each pass.
    ''' The UI stays responsive, which also lets other event handlers run in the middle of the
    ''' caller. With zero or a negative value, it returns at once or after a single pass.
    ''' </summary>
    Public Shared Sub PausaProgram(ByVal pSecondi As Integer)
        Dim mDataFine As DateTime = DateTime.Now
        mDataFine = mDataFine.AddSeconds(pSecondi)

        Dim Conto As Long
        While Date.Now <= mDataFine
            System.Windows.Forms.Application.DoEvents()
            Conto += 1
        End While
    End Sub

    ''' <summary>
    ''' Serializes s as a JSON string literal and cuts off the surrounding quotes, leaving escaped
    ''' text to splice into hand-built JSON. For example, He said "hi" becomes He said \"hi\".
    ''' Nothing gives an empty string.
    ''' </summary>
    Private Shared Function JsonText(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim q As String = New JavaScriptSerializer().Serialize(s)
        Return q.Substring(1, q.Length - 2)
    End Function

End Class
