' Supplies keynote data to a key-based tree load. LoadKeynoteEntries checks the key and then
' copies entries from SharedVars.kn_NextGenDoc into the load content. The private constructor
' leaves only the shared members usable.
Imports Autodesk.Revit.DB

Friend NotInheritable Class KeynotesDatabase
    ' This class encapsulates keynote database in MasterKey  
    ' private constructor
    Private Sub New()


    End Sub

    ' retrieves current version string from database
    Public Shared ReadOnly Property CurrentVersion() As String
        Get
            ' Without a server-side stamp the current time is returned, so each read gives a new
            ' value.
            Dim datestamp As String = DateTime.Now.ToString
            If SharedVars.mk_ServerSideDataUpdated <> "" Then
                datestamp = SharedVars.mk_ServerSideDataUpdated
            End If

            SharedCode.Logger("Mkey Date Stamp =>  " & datestamp)
            Return datestamp

        End Get
    End Property

    ' checks if the specified key exists in database
    Public Shared Function IsValidDBKey(ByVal key As String) As Boolean
        ' CBool converts text such as "True", "False" or a number; any other text throws
        ' InvalidCastException instead of returning False.
        Return CBool(key)

    End Function

    ' loads keynote entries with the specified key into "content" 
    Public Shared Sub LoadKeynoteEntries(ByVal key As String, ByRef kdrlc As KeyBasedTreeEntriesLoadContent)
        If Not IsValidDBKey(key) Then
            Throw New ArgumentOutOfRangeException("key", key, "The specified key cannot be found in the database")
        End If

        If kdrlc Is Nothing Then
            Throw New ArgumentNullException("kdrlc")
        End If

        ' Entries flagged DuplicateWS or deleted are skipped. A Root parent makes a top-level
        ' entry, and any other parent value becomes the entry's parent key. A failing entry is
        ' dropped without stopping the loop.
        For Each kn As cl_kn_NextGenDoc In SharedVars.kn_NextGenDoc

            Try
                If kn.KeynoteStatus <> "DuplicateWS" Then

                    If kn.KeynoteDeleted = False Then
                        If kn.KeynoteParant = "Root" Then

                            kdrlc.AddEntry(New KeynoteEntry(kn.KeynoteNo, kn.KeynoteText))
                        Else

                            kdrlc.AddEntry(New KeynoteEntry(kn.KeynoteNo, kn.KeynoteParant, kn.KeynoteText))
                        End If

                    End If
                End If


            Catch ex As Exception

            End Try
        Next

    End Sub

End Class
