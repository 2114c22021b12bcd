''' <summary>
''' Holds the fixed locations used to move several program packages between a network share, an FTP
''' server and an HTTP server. Each location is a read-only auto property with a constant string
''' initializer and no logic. Properties are grouped per package, and the summary comment above each
''' group names it. In the names, CPOF marks a UNC share path, CPON an FTP URL and CCON an HTTP URL.
''' The suffix _FP marks a folder, _FPN a full file path and _FN a bare file name. No value is built
''' from another, so moving a folder means editing every literal that repeats it.
''' </summary>
Public Class cls_EMU_Progs

    ''' <summary>
    ''' AlreTixStartService
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixStartService_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\AlreTixStartService"
    ''' <summary>
    ''' FTP counterpart of the share folder above; the last folder segment is the same on both
    ''' sides.
    ''' </summary>
    Public ReadOnly Property P_CPON_AlreTixStartService_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AlreTixStartService"
    ''' <summary>
    ''' Equals the share folder above plus the file name FileListe.txt, written out in full rather
    ''' than joined at run time.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixStartServiceListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\AlreTixStartService\FileListe.txt"

    ''' <summary>
    ''' StartGlobalUpdate
    ''' </summary>
    Public ReadOnly Property P_CPOF_StartAlreTixKundenUpdateAll_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate"
    ''' <summary>
    ''' The share folder is ClientAllStartUpdate while the FTP folder on the next line is
    ''' StartGlobalUpdate, so the two sides do not share a folder name and must be renamed
    ''' separately.
    ''' </summary>
    Public ReadOnly Property P_CPOF_StartAlreTixKundenUpdateAllListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate\FileListe.txt"
    Public ReadOnly Property P_CPON_StartAlreTixKundenUpdateAll_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/StartGlobalUpdate"

    ''' <summary>
    ''' StandardTextPrepare
    ''' </summary>
    Public ReadOnly Property P_CPOF_StandardTextPrepare_FP As String = "\\192.168.1.10\Develop\Develop_AlreTixNet\ProgExes\StandardTextPrepare\StandardTextPrepare\bin\Release"
    ''' <summary>
    ''' Unlike the other share paths, which sit under the Update\Current\Progs tree, this list sits
    ''' in a bin\Release folder.
    ''' </summary>
    Public ReadOnly Property P_CPOF_StandardTextPrepareListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTixNet\ProgExes\StandardTextPrepare\StandardTextPrepare\bin\Release\FileListe.txt"
    Public ReadOnly Property P_CPON_StandardTextPrepare_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/StandardTextPrepare"

    ''' <summary>
    ''' GlobalUpdate
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAll_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate"
    ''' <summary>
    ''' The share folder ClientAllUpdate maps to the FTP folder GlobalUpdate, the same kind of name
    ''' split as in the start group.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAllListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\FileListe.txt"
    Public ReadOnly Property P_CPON_AlreTixKundenUpdateAll_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate"
    ''' <summary>
    ''' The four share paths keep each satellite resource assembly in its culture subfolder (de-DE,
    ''' fr, it, zh-CN), the layout .NET uses to locate localized resources.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAllde_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\de-DE\Microsoft.Win32.TaskScheduler.resources.dll"
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAllfr_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\fr\Microsoft.Win32.TaskScheduler.resources.dll"
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAllit_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\it\Microsoft.Win32.TaskScheduler.resources.dll"
    Public ReadOnly Property P_CPOF_AlreTixKundenUpdateAllzh_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\zh-CN\Microsoft.Win32.TaskScheduler.resources.dll"
    ''' <summary>
    ''' On FTP the culture folder is flattened into a file-name prefix and .compcrypt is appended;
    ''' for example, zh-CN\Microsoft.Win32.TaskScheduler.resources.dll on the share becomes
    ''' zhMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt directly in the GlobalUpdate folder,
    ''' and the region part is dropped.
    ''' </summary>
    Public ReadOnly Property P_CPON_AlreTixKundenUpdateAllde_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/deMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public ReadOnly Property P_CPON_AlreTixKundenUpdateAllfr_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/frMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public ReadOnly Property P_CPON_AlreTixKundenUpdateAllit_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/itMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public ReadOnly Property P_CPON_AlreTixKundenUpdateAllzh_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/zhMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"

    ''' <summary>
    ''' APInstall
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPINstall_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Install"
    ''' <summary>
    ''' The HTTP folder repeats the path after RelatingProgs of the FTP folder on the next line;
    ''' every CCON value in the class follows this same mirroring of its FTP counterpart.
    ''' </summary>
    Public ReadOnly Property P_CCON_JuMaSAPInstall_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Install"
    Public ReadOnly Property P_CPON_AlreTixApInstall_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Install"

    ''' <summary>
    ''' Bare name of the list whose full share path follows; the two must change together because
    ''' the full path repeats the name literally.
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPINstallListe_FN As String = "FileListeInstall.txt"
    Public ReadOnly Property P_CPOF_JuMaSAPINstallListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Install\FileListeInstall.txt"
    ''' <summary>
    ''' Remote list names are the share name with .compCrypt appended, so FileListeInstall.txt
    ''' becomes FileListeInstall.txt.compCrypt on both FTP and HTTP.
    ''' </summary>
    Public ReadOnly Property P_CPON_AlreTixApInstallListe_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Install/FileListeInstall.txt.compCrypt"
    Public ReadOnly Property P_CCON_JuMaSAPInstallAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Install/FileListeInstall.txt.compCrypt"

    ''' <summary>
    ''' BeaServer
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixBeaServerListe_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\BeaServer"
    ''' <summary>
    ''' The folder properties in this group carry Liste in their names, but their values point at
    ''' the BeaServer folder rather than at a file.
    ''' </summary>
    Public ReadOnly Property P_CPOF_AlreTixBeaServerListe_FN As String = "FileListeBeaServerForUpdate.txt"
    Public ReadOnly Property P_CPOF_AlreTixBeaServerListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\BeaServer\FileListeBeaServerForUpdate.txt"

    ''' <summary>
    ''' Each remote list path here equals its folder plus FileListeBeaServerForUpdate.txt.compCrypt;
    ''' the FTP pair is followed by the matching HTTP pair.
    ''' </summary>
    Public ReadOnly Property P_CPON_AlreTixBeaServerListe_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/BeaServer/FileListeBeaServerForUpdate.txt.compCrypt"
    Public ReadOnly Property P_CPON_AlreTixBeaServerListe_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/BeaServer"

    Public ReadOnly Property P_CCON_AlreTixBeaServerAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/BeaServer/FileListeBeaServerForUpdate.txt.compCrypt"
    Public ReadOnly Property P_CCON_AlreTixBeaServerListe_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/BeaServer"

    ''' <summary>
    ''' APStart
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPStartListe_FN As String = "FileListeAlreTixNetStart.txt"
    Public ReadOnly Property P_CPOF_JuMaSAPStartListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\StartAp\FileListeAlreTixNetStart.txt"
    ''' <summary>
    ''' The share copy of this list is named FileListeAlreTixNetStart.txt, but the FTP and HTTP copies
    ''' are named FileListeStart.txt.compCrypt. A rename has to keep this mapping on both sides.
    ''' </summary>
    Public ReadOnly Property P_CPON_AlreTixApStartListe_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Start/FileListeStart.txt.compCrypt"
    ''' <summary>
    ''' Share, FTP and HTTP folders for the start package; its FTP list is declared above, and its
    ''' HTTP list is the last property of the class.
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPStart_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\StartAp"
    Public ReadOnly Property P_CPON_AlreTixApStart_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Start"
    Public ReadOnly Property P_CCON_JuMaSAPStart_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Start"

    ''' <summary>
    ''' APUpdate
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPUpdateListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Update\FileListeAndOrderUpdate.txt"
    ''' <summary>
    ''' Bare name matching the end of the share list path above.
    ''' </summary>
    Public ReadOnly Property P_CPOF_JuMaSAPUpdateListe_FN As String = "FileListeAndOrderUpdate.txt"
    Public ReadOnly Property P_CPON_AlreTixApUpdateListe_FPN As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Update/FileListeAndOrderUpdate.txt.compCrypt"
    Public ReadOnly Property P_CPOF_JuMaSAPUpdate_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Update"
    Public ReadOnly Property P_CPON_AlreTixApUpdate_FP As String = "ftp://ftp.vendor.example/Vendor/JuMaSXP/UpdateAll/RelatingProgs/AP/Update"
    Public ReadOnly Property P_CCON_JuMaSAPUpdate_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Update"
    Public ReadOnly Property P_CCON_JuMaSAPUpdateAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Update/FileListeAndOrderUpdate.txt.compCrypt"
    ''' <summary>
    ''' Although declared in the update group, this value points at the start folder's list and is
    ''' the HTTP counterpart of the FTP start list declared earlier.
    ''' </summary>
    Public ReadOnly Property P_CCON_JuMaSAPStartAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Start/FileListeStart.txt.compCrypt"

End Class
