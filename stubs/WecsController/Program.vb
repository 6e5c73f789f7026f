' Stand-in for the WECS II controller (a device that is not rebuilt here): the command line.
' Starts WecsControllerStandIn on a loopback address and prints one line per packet until
' Ctrl+C or SIGTERM.
Imports System.Threading

Namespace WecsController

    Public Module Program

        Private Const Usage As String =
            "usage: mono WecsController.exe [IP] [--name NAME] [--type 1|2|3|4] [--channels 512|1024]" & vbLf &
            "                               [--shows DIR] [--timeplaner 0|1] [--di 8BITS] [--no-rdm] [--quiet]" & vbLf &
            "  IP           loopback address to bind UDP 5959 on (127.0.0.0/8), default 127.0.0.2" & vbLf &
            "  --name       device name in PollReply (default WECS-II-STANDIN)" & vbLf &
            "  --type       1 WECS512, 2 WECS1024 (default), 3 WECS512_Rentelin, 4 WECS1024_Rentelin" & vbLf &
            "  --shows DIR  show folder: RUN needs DIR/<show>, LISTCOUNT/LISTENTRY list DIR/*.wds" & vbLf &
            "  --di 10000000 initial digital inputs 1..8" & vbLf &
            "  --no-rdm     no simulated RDM devices" & vbLf &
            "  --quiet      do not print each packet"

        Public Function Main(ByVal args As String()) As Integer
            Dim ip As String = "127.0.0.2"
            Dim s As New WecsControllerStandIn With {.PrintToConsole = True}
            Try
                Dim i As Integer = 0
                While i < args.Length
                    Dim a As String = args(i)
                    Select Case a
                        Case "-h", "--help", "/?"
                            Console.WriteLine(Usage)
                            Return 0
                        Case "--name" : i += 1 : s.DeviceName = args(i)
                        Case "--type" : i += 1 : s.DeviceType = Short.Parse(args(i))
                        Case "--channels" : i += 1 : s.ChannelCount = Short.Parse(args(i))
                        Case "--shows"
                            i += 1 : s.ShowFolder = IO.Path.GetFullPath(args(i))
                            IO.Directory.CreateDirectory(s.ShowFolder)
                        Case "--timeplaner" : i += 1 : s.TimePlanerEnabled = args(i) = "1"
                        Case "--di"
                            i += 1
                            For b As Integer = 0 To Math.Min(8, args(i).Length) - 1
                                s.SetDigitalInput(b, args(i)(b) = "1"c)
                            Next
                        Case "--no-rdm" : s.RdmSide.ClearDevices()
                        Case "--quiet" : s.PrintToConsole = False
                        Case Else
                            If a.StartsWith("-") Then Throw New ArgumentException("unknown option " & a)
                            ip = a
                    End Select
                    i += 1
                End While
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
                Console.Error.WriteLine(Usage)
                Return 2
            End Try

            Try
                s.Start(ip)
            Catch ex As Exception
                Console.Error.WriteLine("cannot start on " & ip & ": " & ex.Message)
                Return 1
            End Try
            For Each d In s.RdmSide.Devices
                Console.WriteLine("  RDM device " & d.ToString())
            Next
            If s.ShowFolder <> "" Then Console.WriteLine("  show folder " & s.ShowFolder)

            Dim done As New ManualResetEvent(False)
            AddHandler Console.CancelKeyPress, Sub(sender, e)
                                                   e.Cancel = True
                                                   done.Set()
                                               End Sub
            done.WaitOne()
            s.Stop()
            Return 0
        End Function

    End Module

End Namespace
