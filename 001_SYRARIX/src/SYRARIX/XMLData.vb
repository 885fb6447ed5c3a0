Imports System.IO
Imports System.Runtime.Serialization

Namespace SYRARIX
''' <summary>
''' The project's placed lights (listStrips_Data) kept in its folder as XML. The Definitions
''' classes are Serializable, so the serializer writes all their fields, Friend ones included.
''' </summary>
Module XMLData

    Friend Const FILENAME_PLACEMENTS As String = "Placements.xml"

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Write the strips to the project folder's placement file
    ' RETURNS:  F=problem (message shown)
    ' CALLED BY: MainPanel.SaveProject()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Function SavePlacements(ByVal sFolder As String, ByRef listSave As List(Of Definitions.Strip)) As Boolean
        Dim sPath As String = sFolder & "\" & FILENAME_PLACEMENTS

        Try
            Using fs As New FileStream(sPath, FileMode.Create)
                Call New DataContractSerializer(GetType(List(Of Definitions.Strip))).WriteObject(fs, listSave)
            End Using
            Return True
        Catch ex As Exception
            ExMessage("Unable to save placement data", sPath, ex.Message)
            Return False
        End Try
    End Function

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    ' PURPOSE:  Read the project folder's placement file into listRead (emptied first)
    ' RETURNS:  F=problem (message shown); a project with no file yet reads as no strips
    ' CALLED BY: MainPanel.OpenProject()
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend Function ReadPlacements(ByVal sFolder As String, ByRef listRead As List(Of Definitions.Strip)) As Boolean
        Dim sPath As String = sFolder & "\" & FILENAME_PLACEMENTS

        listRead.Clear()
        If Not FileExists(sPath, False) Then Return True
        Try
            Using fs As New FileStream(sPath, FileMode.Open, FileAccess.Read)
                listRead.AddRange(CType(New DataContractSerializer(GetType(List(Of Definitions.Strip))).ReadObject(fs), List(Of Definitions.Strip)))
            End Using
            Return True
        Catch ex As Exception
            ExMessage("Unable to read placement data", sPath, ex.Message)
            Return False
        End Try
    End Function

End Module
End Namespace
