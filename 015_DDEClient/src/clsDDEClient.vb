Imports NDde.Client
Imports NDde
Public Class clsDDEClient
    ''' <summary>
    ''' DDE conversation opened by the constructor; Execute and Request use it only while bConnected
    ''' is True.
    ''' </summary>
    Private cDDE As Global.NDde.Client.DdeClient 'Ndde
    ''' <summary>
    ''' Set to True only after Connect returns without error, and cleared by Dispose, so any later
    ''' Execute or Request call does nothing.
    ''' </summary>
    Private bConnected As Boolean = False
    ''' <summary>
    ''' Timeout in milliseconds for each Execute and Request call; it is read at call time, so
    ''' changes apply to the next call.
    ''' </summary>
    Public TimeOut As Integer = 1000
    ''' <summary>
    ''' When True, Request calls Request_Uni instead of Request; it is read on every call.
    ''' </summary>
    Public Unicode As Boolean = False
    Public Enum DDEServerTypes
        OSLO = 0
        SollaTor = 1
    End Enum
    Public Enum DDETopicTypes
        OSLO_System = 0
        OSLO_Command = 1
        OSLO_GlobalData = 2
        SollaTor_System = 3
        SollaTor_Scheme = 4
    End Enum
    ''' <summary>
    ''' Maps the two enums to a service and topic name, then connects at once; for example, SollaTor
    ''' with SollaTor_Scheme gives service "SollaTor" and topic "Scheme".
    ''' </summary>
    Public Sub New(ByVal DDEServerType As DDEServerTypes, ByVal DDETopic As DDETopicTypes)
        Dim bError As Boolean
        Dim sService As String
        Dim sTopic As String

        sService = ""
        sTopic = ""
        bError = False

        ' A topic that does not belong to the chosen server leaves the topic name empty.
        Select Case DDEServerType
            Case DDEServerTypes.OSLO
                sService = "OSLODDE"
                Select Case DDETopic
                    Case DDETopicTypes.OSLO_System
                        sTopic = "System"
                    Case DDETopicTypes.OSLO_Command
                        sTopic = "OSLO_Command"
                    Case DDETopicTypes.OSLO_GlobalData
                        sTopic = "GlobalData"
                End Select
            Case DDEServerTypes.SollaTor
                sService = "SollaTor"
                Select Case DDETopic
                    Case DDETopicTypes.SollaTor_System
                        sTopic = "System"
                    Case DDETopicTypes.SollaTor_Scheme
                        sTopic = "Scheme"
                End Select
        End Select

        Try

            cDDE = New Global.NDde.Client.DdeClient(sService, sTopic)

            cDDE.Connect()
        Catch ex As NDde.DdeException
            bError = True
            Throw New System.Exception("No DDE Server Exist")
        End Try

        If bError = False Then
            bConnected = True
        End If

    End Sub
    ''' <summary>
    ''' Releases the DDE client and clears the connected flag, so later calls on this object send
    ''' nothing.
    ''' </summary>
    Public Sub Dispose()
        If cDDE IsNot Nothing Then cDDE.Dispose()
        bConnected = False
        Me.Finalize()
    End Sub
    Public Sub Execute(ByVal CMDString As String)
        ' When not connected, nothing is sent and no error is raised.
        If bConnected = True Then
            Try
                cDDE.Execute(CMDString, TimeOut)
            Catch ex As NDde.DdeException
                Throw New System.Exception("Execution error")
            End Try
        End If
    End Sub
    Public Function Request(ByVal item As String) As String
        ' Stays "" when not connected, so an empty result can also mean no request was made.
        Request = ""
        If bConnected = True Then
            Try
                If Unicode = True Then
                    Request = cDDE.Request_Uni(item, TimeOut)
                Else
                    Request = cDDE.Request(item, TimeOut)
                End If
            Catch ex As Exception
                Throw New System.Exception("Request Failed")
            End Try
        End If
    End Function


End Class
