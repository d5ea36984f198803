' Keeps an in-memory, name-keyed set of software parameters for the current app type. Refresh
' empties the set and posts the user's ID and password to the associate parameters API. It writes
' each returned flag into the Parameters table through SaveUserInfo, then reloads every row for
' the app type from the database. A failed download is only logged, and the existing database rows
' are still loaded.
Imports System.Collections.ObjectModel
Imports System.Data.SqlServerCe
Imports System.Xml
Imports GARTERO.Logging

Namespace WWW
Public Class SoftwareParameters
    Inherits KeyedCollection(Of String, SoftwareParameter)

    Private _accessController As AccessController

    Public Sub New(accessController As AccessController)

        _accessController = accessController
    End Sub

    Public Sub Refresh()
        Try
            ' Because the collection is cleared first, a failed query leaves it holding only the
            ' rows added before the failure, possibly none.
            Me.Clear()

            GetAssociateParameters()

            ' Load all parameters into the collection
            Using cmd As New SqlCeCommand("SELECT ParameterName, ParameterAlias, ParameterValue, ParameterDate FROM Parameters WHERE SoftwareTypeID = @a", _accessController.DbConnection.Connection)
                cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType))
                Using rdr As SqlCeDataReader = cmd.ExecuteReader
                    Do While rdr.Read
                        ' A duplicate ParameterName would make Add throw; the catch below logs it
                        ' and stops loading.
                        Me.Add(New SoftwareParameter(rdr.Item("ParameterName").ToString, rdr.Item("ParameterAlias").ToString, CBool(rdr.Item("ParameterValue")), CDate(rdr.Item("ParameterDate"))))
                    Loop
                End Using
            End Using
        Catch ex As Exception
            CoreApplicationServices.LogManager.GetLogger.ErrorException("Refresh", ex)
        End Try
    End Sub


    Protected Overrides Function GetKeyForItem(item As SoftwareParameter) As String
        Return item.Name
    End Function

    ''' <summary>
    ''' Child elements of the Parameters/Associate node become parameters: the element name is the
    ''' parameter name, its Value attribute is read with CBool, and an optional ExpiryDate child is
    ''' read with CDate. Elements without a Value attribute are skipped, and the alias is always
    ''' stored as empty.
    ''' </summary>
    Private Sub GetAssociateParameters()
        Dim parametersNode As XmlNode
        Dim parametersNodechild As XmlNode
        Dim paramExpiryDateNode As XmlNode
        Dim paramValueNode As XmlNode
        Dim paramValue As Boolean
        Dim paramAlias As String = ""
        Dim paramName As String
        Dim paramExpiryDate As Date
        Dim rtn As XmlNode
        Dim saveUserInfo As SaveUserInfo

        Try
            ' download the data
            With New WebPoster(CoreApplicationServices.GetUrl("api/associateparameters"))
                .WebParameters.AddItem("assoc_id", _accessController.UserInfo.UserID.ToString)
                .WebParameters.AddItem("assoc_pswd", _accessController.UserInfo.Password)
                .WebParameters.AddItem("software_type", CoreApplicationServices.AppType)
                .WebParameters.AddItem("software_version", CoreApplicationServices.VersionString)
                rtn = .PostItAndReturnXml()
            End With

            If rtn IsNot Nothing Then
                parametersNode = rtn.SelectSingleNode("//Parameters/Associate")

                If parametersNode IsNot Nothing Then
                    saveUserInfo = New SaveUserInfo(_accessController)

                    parametersNodechild = parametersNode.FirstChild
                    Do While parametersNodechild IsNot Nothing

                        Select Case parametersNodechild.Name
                            ' These elements describe the associate rather than a flag, so they
                            ' are not saved as parameters.
                            Case "ID", "ServerTime", "SoftwareKey", "Software"
                                ' skip these 
                            Case Else
                                paramName = parametersNodechild.Name
                                paramAlias = ""
                                paramValueNode = parametersNodechild.Attributes.GetNamedItem("Value")
                                If paramValueNode IsNot Nothing Then

                                    paramValue = CBool(paramValueNode.InnerText)
                                    paramExpiryDateNode = parametersNodechild.SelectSingleNode("ExpiryDate")
                                    ' Without an ExpiryDate child, the SetParameter default date
                                    ' is stored.
                                    If paramExpiryDateNode Is Nothing Then
                                        saveUserInfo.SetParameter(paramName, paramAlias, paramValue)
                                    Else
                                        paramExpiryDate = CDate(paramExpiryDateNode.InnerText)
                                        saveUserInfo.SetParameter(paramName, paramAlias, paramValue, paramExpiryDate)
                                    End If
                                End If
                        End Select

                        parametersNodechild = parametersNodechild.NextSibling
                    Loop
                End If
            End If
        Catch ex As Exception
            ' Any failure, including an unparsable Value or date string, ends the loop with the
            ' earlier items already saved. It is only logged, so Refresh still reads the database
            ' afterwards.
            CoreApplicationServices.LogManager.GetLogger.ErrorException("DownloadParameters", ex)
        End Try
    End Sub

End Class
End Namespace
