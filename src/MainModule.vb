' Carries operator details from each profile's Airlink Express Old\OperatorInfo.xml into its live
' OperatorInfo.xml, for every folder beside the current user's profile folder. Main builds each
' profile's data path, and ConvertOperatorInfo copies all sixteen OperatorInfoXML properties from
' the Old file to the live one and saves. The profile named by the first argument converts from
' its existing Old copy. Any other profile with a data folder first copies its live file into Old
' and then converts from that copy.
Imports System.IO

Module MainModule
    <STAThread()> _
    Sub Main(ByVal args() As String)
        ' With no arguments this indexing throws before any folder is visited.
        Dim profileName As String = args(0)
        Dim uPath As String
        uPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Splitting at the profile folder turns C:\Users\op1\AppData\Local into C:\Users\ and
        ' \AppData\Local, so the same tail can be rebuilt under every profile folder.
        Dim profilePath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
        Dim leftPath As String = profilePath.Substring(0, profilePath.Length - Path.GetFileName(profilePath).Length)
        Dim rightPath As String = uPath.Substring(profilePath.Length)
        Dim di As New DirectoryInfo(leftPath)
        For Each dinfo As DirectoryInfo In di.GetDirectories
            ' For a profile folder named op2 this gives C:\Users\op2\AppData\Local\Airlink
            ' Express.
            Dim daPath As String = leftPath + dinfo.Name + rightPath + "\Airlink Express"
            ' Any failure here, such as a missing file or column, abandons only this profile and
            ' the loop moves on to the next folder.
            Try
                If dinfo.Name = profileName Then
                    ConvertOperatorInfo(daPath)
                Else
                    If Directory.Exists(daPath) Then
                        If Directory.Exists(daPath + "\Old") = False Then
                            Directory.CreateDirectory(daPath + "\Old")
                        End If

                        If File.Exists(daPath + "\OperatorInfo.xml") Then
                            ' Because the backup is overwritten with the live file, the conversion
                            ' that follows reads the file's own current values back and re-saves
                            ' them.
                            File.Copy(daPath + "\OperatorInfo.xml", daPath + "\Old\OperatorInfo.xml", True)
                        End If
                        ConvertOperatorInfo(daPath)
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Both userDir and userDir\Old must hold an OperatorInfo.xml with at least one row, or a
    ''' constructor throws to Main. Only the userDir file is written.
    ''' </summary>
    Private Sub ConvertOperatorInfo(ByVal userDir As String)
        Dim newO As New OperatorInfoXML(userDir)
        Dim oldO As New OperatorInfoXML(userDir + "\Old")
        newO.Callsign = oldO.Callsign
        newO.City = oldO.City
        newO.County = oldO.County
        newO.EmailAddress = oldO.EmailAddress
        newO.Grid = oldO.Grid
        newO.opName = oldO.opName
        newO.State = oldO.State
        newO.WebAddress = oldO.WebAddress
        newO.IOTA = oldO.IOTA
        newO.CQZ = oldO.CQZ
        newO.ITUZ = oldO.ITUZ
        newO.QSL_VIA = oldO.QSL_VIA
        newO.EPC = oldO.EPC
        newO.TenX = oldO.TenX
        newO.QRZUserName = oldO.QRZUserName
        newO.QRZPassword = oldO.QRZPassword
        newO.Save()
    End Sub

End Module
