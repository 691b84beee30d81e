' Stand-in for the maker's live-update client. The update server is not rebuilt: the build
' published in the folder named by CartellaAggiornamenti in Tares.ini (file build.txt, one number)
' is compared with the running one.
Imports System.IO

Namespace Updater.Classi

    Public Class Aggiornamento

        ''' <summary>True when the published build is newer than the running one.</summary>
        Public Function ControllaAggiornamento(ByVal buildCorrente As Integer, ByVal mostraMessaggi As Boolean) As Boolean
            Dim cartella = LicenseManager.ProductConfiguration.Current.Valore("CartellaAggiornamenti")
            If cartella = "" Then Throw New InvalidOperationException("Cartella degli aggiornamenti non configurata.")
            Dim pubblicata = CInt(File.ReadAllText(Path.Combine(LicenseManager.ProductConfiguration.PercorsoCompleto(cartella), "build.txt")).Trim)
            Dim nuova = pubblicata > buildCorrente
            If mostraMessaggi Then
                MessageBox.Show(If(nuova, "È disponibile una nuova versione (build " & pubblicata & ").", "Il programma è aggiornato (build " & buildCorrente & ")."), "Aggiornamenti", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return nuova
        End Function

    End Class

End Namespace
