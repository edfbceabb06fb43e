' Holds the application's settings and session state in public fields. It wraps one SQL Server or
' Access connection plus a second SQL Server connection, reads and writes an XML config file and
' the Windows registry, and converts Vietnamese text between Unicode, TCVN3 and unaccented
' letters. SQLOpenConn must run first, because it sets glbConn and glbIsConnnected, which the SQL
' helpers check before reusing the shared command and data adapter. Most helpers catch their own
' exceptions, log them, show a modal error form through ErrHandle, and then return a sentinel such
' as Nothing, 0, -1 or an empty string. The config helpers create the XML file with defaults on
' first use and save it after every write.
Imports System.Threading
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Security.AccessControl

''' <summary>
''' All of the state below lives on one instance. The SQL helpers share glbConn, glbCommand,
''' glbDataAdapter and glbBuilder and reassign them on each call, so calls on the same instance must
''' not overlap across threads.
''' </summary>
Public Class clsMyAppParent
    ''' <summary>
    ''' WinINet call that returns nonzero when the machine reports an internet connection and writes
    ''' flags describing it into lpdwFlags. dwReserved must be 0.
    ''' </summary>
    Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpdwFlags As Integer, ByVal dwReserved As Integer) As Integer
    '..:: DAT CAC BIEN CO KHAI BAO BIEN KET NOI DB ::...
    Public Enum TypeExecuteSQL
        ''' <summary>
        ''' Selects the branch taken in SQLExecuteWithTransaction. Values 1 and 2 return the
        ''' command's own result, and 3 and 4 return a filled DataSet or DataTable.
        ''' </summary>
        ExecuteScalar = 1
        ExecuteNonQuery = 2
        ExecuteReturnDataset = 3
        ExecuteReturnDatatable = 4
    End Enum
    '--------------------------------------------------------------------------------------
    Public glbDBVersion As Long = 57
    Public glbLastUpdate As String = "08/01/2016"
    Public TEMPLATE_VERSION As String = "12"
    Public blnIS_EVTARO As Boolean = False
    '--------------------------------------------------------------------------------------
    'Theo doi login 
    Public Const glbDoiDeTiepTuc As Integer = 7
    '..:: BIEN TINH TRANG CUA QUA TRINH BAY GIO NGOAI TE
    Public isStop As Boolean
    '..:: BIEN TINH TRANG CUA QUA TRINH KHAI HOA DON HANG LOAT
    Public isStopKhaiHangLoat As Boolean
    '..:: CHUOI KET NOI TOI CSDL tự động get theo key local
    Public glbSqlConnectionString As String
    '--------------------------------------------------------------------------------------
    Public KEY_TYPE_DN As String
    Public glbIsSuDungNgoaiTeVAT As Integer
    Public glbTypeHoaDonGTGT As Integer
    'Chế độ dùng VỎ hóa đơn của doanh nghiệp để làm hóa đơn giá trị gia tăng
    'THIET DAT IN MAU TIENG ANH : IN HOA DON THAY MAU TIENG VIET VA TIENG ANH
    Public glbIsMauTiengAnh As Integer
    Public glbIsDNDuoc As Integer
    Public glbIsNullSoLuong As Integer 'check thay the khac null2 la 0
    Public glbIsMauEngViet As Integer
    Public glbIsNgoaiTe As Integer
    'Theo dõi tự nhập số thứ tự 
    Public glbIsTuNhapSTT As Integer
    '--------------------------------------------------------------------------------------
    'An hien chiet khau
    '#Note: Ko an 1, an 2
    Public glbIsHienCotChietKhau As Integer
    '--------------------------------------------------------------------------------------
    'Lua chon xuat hoa don gtri gia tang theo tung san pham hay mot doi tuong 0 la gop,1 la tung doi tuong ton kho
    Public glbIsHoaDonGTGTNhieuTS As Integer
    'An thue GTGT
    Public glbIsKhongTinhVAT As Integer
    Public glbXemTruocKhiIn As Integer
    Public glbPOST As Integer 'Gửi hóa đơn lên thuế
    Public glbSendSMS As Integer 'Send sms
    Public glbSendEmail As Integer 'Send email đối tác hóa đơn
    Public glbXuatTruocXacThucTruoc As Integer 'THIET LAP XUAT TRUOC VA LAY SO HOA DON THEO 0: KO AP DUNG; 1: UNC; 2: MAU
    Public glbLapTruocXuatTruoc As Integer
    Public glbIsKhoanGiamTru As Integer
    Public glbTuDongTimKiem As Integer
    '--------------------------------------------------------------------------------------
    'Theo doi so le khi su dung VAT
    Public glbIsSoLeVAT As Integer
    'Biến theo dõi debug hay không debug (0: Ko debug, 1: Có debug)
    Public glbIsDebug As Integer

    '--------------------------------------------------------------------------------------
    'Them ghi chu vao cho model mac dinh
    Public glbThemGhiChu As Integer
    Public Key_MAU_SO_IMPORT As String
    Public Key_KY_HIEU_IMPORT As String
    Public glbIsHienThiChonMauHoaDon As Integer
    Public glbAutoUploadHoaDon As Integer
    Public glbPhamViSuDung As Integer
    Public glbTaiKhoanTichHop As String
    Public glbSoBanInMaxBanGoc As Integer = 2

    Public glbTuDongXuatHoaDonKhiNotify As Integer = 0

    'Phần thiết lập: Số dòng report xuất ra xuất bảng kê
    Public glbNumber_Row_Report As Integer
    'Phần thiết lập: Sử dụng hóa đơn của đơn vị chủ quản
    '0: mặc định
    '1: Sử dụng thông tin của đơn vị chủ quản
    Public glbIsDonViChuQuan As Integer
    Public glbIsInMauChu As String
    Public glbIsChiNhanh As Integer
    Public isConfirmExit As Boolean

    Public glbIsDaiLyInHoaDon As Integer
    Public glbIsDungChungHang As Integer
    Public glbIsNotInGachCheo As Integer

    Public glbDaiLyBanVe As Long
    Public glbMaDaiLyVeMayBay As String
    Public glbWebServiceLayThongTinVe As String


    'Thiết lập cửa ký điện tử
    Public glbCong_Ky_VNACCS As String
    Public glbSign_Client As String
    Public glbSign_Server As String
    Public glbSign_Service As String
    Public TokenIsTrust As Boolean


    '--------------------------------------------------------
    'THIẾT LẬP XUẤT XML CÓ KÝ ĐIỆN TỬ HAY KO
    Public glbIsSignDigital_PH As String
    '..:: KHAI BAO TRANG THAI TINH TOAN HOA DON CHUYEN PHAT
    Public glbTHIET_LAP_IN_TGTT As Integer
    Public glbTHIET_LAP_IN_TGNT_TRU As Integer
    Public glbTHIET_LAP_IN_TGNT_CONG As Integer
    Public glbTHIET_LAP_IN_EXCEL As Integer
    Public glbIsTRINH_KY As String = "1"
    Public Const glbTenNhomQuanTri As String = "Nhóm người quản trị"
    Public Const glbTenNhomSuDung As String = "Nhóm người sử dụng"
    Public Const glbTenNhomChiXem As String = "Nhóm người chỉ xem"
    Public ActionCode_DANG_NHAP As String = "DANG_NHAP"
    Public ActionCode_DANG_XUAT As String = "DANG_XUAT"
    Public ActionCode_SUA_HD As String = "SUA_HD_GTGT"
    Public ActionCode_SUA_KHOI_TAO As String = "SUA_KHOI_TAO"
    Public ActionCode_SUA_PHAT_HANH As String = "SUA_PHAT_HANH"
    Public ActionCode_THEM_HD As String = "THEM_HD"
    Public ActionCode_THEM_KHOI_TAO As String = "THEM_KHOI_TAO"
    Public ActionCode_THEM_PHAT_HANH As String = "THEM_PHAT_HANH"
    Public ActionCode_XOA_HD As String = "XOA_HD"
    Public ActionCode_XOA_KHOI_TAO As String = "XOA_KHOI_TAO"
    Public ActionCode_XOA_PHAT_HANH As String = "XOA_PHAT_HANH"
    Public ActionCode_IN_HD As String = "IN_HD"
    Public ActionCode_XULY_HD As String = "XULY_HD"
    Public ActionCode_COPY_HD As String = "COPY_HD"
    ''' <summary>
    ''' TU NHAP VAO 7,8,9 MUC DO LOG
    ''' </summary>
    Public glbKey_log As String = "3"

    '..:: CAC KHOA DINH DANH ID CUA THONG TIN CONG TY, CHI NHANH
    Public KEY_MA_CN As String
    Public KEY_TEN_CN As String
    Public KEY_TEN_DV_CHU_QUAN As String
    Public KEY_MA_DV_CHU_QUAN As String
    Public KEY_DIA_CHI_DV_CHU_QUAN As String

    '..:: CAC KHOA DINH DANH ID CUA THONG TIN DOANH NGHIEP (Neu ko dung toi  cong ty nao thi khai bao lai)
    Public Key_MADN As String
    Public Key_TENDN As String
    Public Key_TEN_NGUOI_DAI_DIENDN As String
    Public Key_CHU_TAI_KHOANDN As String
    Public Key_TEN_TAI_KHOANDN As String
    Public Key_TEN_NGAN_HANGDN As String
    Public Key_DIA_CHIDN As String
    Public Key_DIEN_THOAIDN As String
    Public Key_FAXDN As String
    Public Key_MA_CO_QUAN_THUE_DN As String
    Public Key_TEN_CO_QUAN_THUE_DN As String
    Public Key_TEN_NGUOI_LIEN_HE As String
    Public Key_DIEN_THOAI_NGUOI_LIEN_HE As String
    Public Key_EMAILDN As String
    Public Key_GHI_CHU_TT_DN As String
    Public Key_LaDaiLy As String = "0"
    ''' <summary>
    ''' Phần Thiết lập làm tròn
    ''' </summary>
    ''' <remarks></remarks>
    Public glbLamTron As Integer = 6
    ''' <summary>
    ''' làm tròn đến chữ số thập phân
    ''' </summary>
    ''' <remarks></remarks>
    Public glbLamTronVND As Integer = 0
    Public isHoiDeKiemTraHS As Boolean
    Public glbLAM_TRON_LUONG As Integer
    Public glbLAM_TRON_DGIAKB As Integer
    Public glbLAM_TRON_TRIGIA_KB As Integer
    Public glbLAM_TRON_DGIA_TT As Integer
    Public glbLAM_TRON_TRIGIA_TT As Integer
    Public isVersion As Long
    Public glbLAM_TRON_DINHMUC As Integer
    Public glbLAM_TRON_PHANBOPHI As Integer
    Public glbLAM_TRON_KHAC As Integer
    ''' <summary>
    ''' Both hive fields hold LocalMachine. RegReadRegistry and RegWriteRegistry work on the XML
    ''' config file whatever hive they are given, so only the *Win, K3 and GetRegistryKey readers
    ''' and writers reach a real hive.
    ''' </summary>
    Public Reg_Key_Hive As RegistryHive = RegistryHive.LocalMachine
    Public Reg_Key_LocalMachine As RegistryHive = RegistryHive.LocalMachine
    '--------------------------------------------------------------------------------------
    'Khai bao bien luu tru cac tham so trong REGISTRY
    Public Reg_Key_Haiquan As String = "haiquan"
    Public Reg_Key_Login As String = "login"
    Public Reg_Key_UserInfo As String = "UserInfo"
    Public Reg_Key_Backup As String = "Backup"
    Public Reg_Key_DialUp As String = "DialUp"
    Public Reg_Key_Proxy As String = "Proxy"
    Public Reg_Key_Auto As String = "Auto"
    Public Reg_Key_ECUSVAR As String = "ECUSVAR"
    Public Reg_Key_NhapHang As String = "NhapHang"
    Public Reg_Key_SendError As String = "SendError"
    Public Reg_Key_Key As String = "Key"
    Public Reg_Key_License As String = "License"
    Public Key_KhoangThoiGianBackup As String
    Public Key_NhacNhoBackup As String
    Public Const THONG_BAO_LUONG_XANH As String = "Tờ khai thuộc diện phải nộp thuế ngay, doanh nghiệp thực hiện in thông báo thuế và" & vbCrLf & "thực hiện nghĩa vụ thuế để lấy thông báo chấp nhận thông quan cho tờ khai"
    Public Const THONG_BAO_LUONG_VANG As String = "Tờ khai được phân luồng Vàng, bạn phải xuất trình bộ hồ sơ tờ khai với cơ quan Hải quan, thông báo thuế sẽ nhận được sau khi doanh nghiệp xuất trình bộ hồ sơ tờ khai"
    Public Const THONG_BAO_LUONG_DO As String = "Tờ khai được phân luồng Đỏ, bạn phải xuất trình bộ hồ sơ tờ khai với cơ quan Hải quan để nhận được thông báo thuế, và làm các bước tiếp theo trong quy trình thủ tục Hải quan điện tử"
    Public glbCHU_HOA As String

    '..:: KHAI BAO BIEN CHINH  BIEN NAY SE DUNG TRONG CAC DOAN CODE XU LY SQL THUC
    Public glbConn As DbConnection
    ''' <summary>
    ''' Set to True only after glbConn.Open succeeds in SQLOpenConn, and nothing in the class sets
    ''' it back to False. The dataset, table, scalar and non-query helpers return early while it is
    ''' False.
    ''' </summary>
    Public glbIsConnnected As Boolean = False
    ''' <summary>
    ''' Reused by every select and update helper. SQLOpenDataSet and SQLOpenDataTable replace its
    ''' SelectCommand, and the update helpers build their insert, update and delete commands from
    ''' it. It must already hold an adapter of the provider that matches glbConn, since the class
    ''' never creates one.
    ''' </summary>
    Public glbDataAdapter As DbDataAdapter
    ''' <summary>
    ''' Most helpers replace this with a fresh command from glbConn. SQLExecuteScalarWithTransaction
    ''' and the two update helpers instead reuse whatever command is current, including any
    ''' Transaction the caller attached to it.
    ''' </summary>
    Public glbCommand As DbCommand
    ''' <summary>
    ''' Must exist before SQLUpdateDataset or SQLUpdateDatasetGetID runs. Each of them reattaches it
    ''' to glbDataAdapter and resets its quoting and conflict settings.
    ''' </summary>
    Public glbBuilder As DbCommandBuilder
    Public glbType As DbType
    '..:: KHAI BAO BIEN CHINH  BIEN NAY SE DUNG TRONG CAC DOAN CODE XU LY SQL THUC
    Public glbConnK3 As DbConnection
    Public glbIsConnnectedK3 As Boolean = False
    Public glbDataAdapterK3 As DbDataAdapter
    Public glbCommandK3 As DbCommand
    Public glbBuilderK3 As DbCommandBuilder
    Public glbTypeK3 As DbType
    '..:: CAC BIEN THONG TIN HE THONG
    Public glbVersion As String = "3.0"
    Public glbVersionType As String = ""
    Public gsIsProxy As String
    Public gsProxyAdd As String
    Public gsProxyPort As String
    Public gsProxyUser As String
    Public gsProxyPassWord As String
    Public gsIsProxyDomain As String
    Public glbDatabaseNameCRM As String
    Public glbDatabaseUserCRM As String
    Public glbDatabasePasswordCRM As String
    Public glbDatabaseServerCRM As String
    Public glbUser As String
    Public glbPassword As String
    Public glbDatabaseName As String
    Public glbDatabaseUser As String
    Public glbDatabasePassword As String
    Public glbDatabaseServer As String
    Public glbSessionID As String
    Public gsUserLeve As String
    Public glbIsMauEngFull As Integer
    Public glbNamLamViec As Integer
    Public glbisCheckTon As Boolean
    'Check cho phép update field
    Public glbIsUpdateField As Integer
    Public glbIsDBNullSoLuong As Integer 'check thay the NULL DE TRANH LOI DB    
    Public glbTypeHoaDonBanHang As Integer
    Public glbIsMauInA5 As Integer
    Public glbIsInThongTinHD_CC As Integer
    Public glbSoHopDong_CC As String
    Public glbNgayKy_HD_CC As String
    Public glbIsPhanQuyenSuDungHoaDon As Integer
    'Khai bao bien luu tru cac tham so thong tin ket noi voi access
    Public glbUserK3 As String
    Public glbPasswordK3 As String
    Public glbDatabaseNameK3 As String
    Public glbDatabaseUserK3 As String
    Public glbDatabasePasswordK3 As String
    Public glbDatabaseServerK3 As String
    Public glbSessionIDK3 As String
    '..::kiem tra mdb
    Public isAccess As Boolean
    ''' <summary>
    ''' A bare "EINVOICENET.mdb" is rewritten to AppStartupPath plus that name the first time
    ''' SQLOpenConn or SQLConnString runs. Any other value is used as given, and the rewritten full
    ''' path is not prefixed again on later calls.
    ''' </summary>
    Public glbDatabaseFile As String
    Public glbDatabaseUserAccess As String
    Public glbDatabasePasswordAccess As String
    'Khai bao BIEN luu tru cac tham so thiet lap chung
    Public glbQueueOrTT As String
    Public glbIPServer As String 'Thông số IP Server
    Public glbIPServer_Webservice As String = "http://localhost/GiaLap/Send.aspx" 'Thông số IP Server Webservice
    Public gsIsProxyDefault As String
    Public glbTuDongLayIP As String
    Public glbEmailAuto As String
    Public glbIsEmailAuto As String
    Public glbIsMobileAuto As String
    Public glbMobileAuto As String
    Public glbTimeIntervalAuto As String
    'Câu lệnh sql
    Public strSQL As String
    'font
    Public glbIsFontUnicodeTCVN3_FormTitle As Boolean = False
    Public glbIsFontUnicodeTCVN3_ToolTip As Boolean = False
    Public glbIsFontUnicode_FormTitle As Boolean = True
    Public glbIsFontUnicode_ToolTip As Boolean = True
    Public glbIsHTML As String
    '..:: KHAI BAO BIEN CHECK XU HOAN HOA DON
    Public glbXuatHoaDonTuDong As String
    Public glbTuDongExportXML As Long
    Public glbKySoSauKhiXuatHoaDon As String
    Public glbInChuyenDoiKhiXuatHoaDon As Long
    Public glbShowNotify As Long
    '..:: KHAI BAO BIEN CHECK TRANG THAI DANG NHAP NHIEU USER VOI CUNG TAI KHOAN HAY KO
    Public glbStatusUserUnique As Long
    '..::Danh cho test giao dien
    Public AppStartupPath As String = Environment.CurrentDirectory
    '..::Danh cho ket noi va truyen nhan
    Public glbComputerName As String = Environ("COMPUTERNAME")
    '..::Khai bao bien lu tru ngay truy cap lan dau tien
    Public glbDateStartUse As String
    'Khoi tao bien mặc định để tự nhận tên phần mềm
    Public APP_NAME_CURR As String = ""
    Public APP_NAME As String = "EINVOICENET"
    Public APP_NAME_KNET As String = "EINVOICENET"
    Public APP_NAME_K4NET As String = "EINVOICENET"
    Public FILE_NAME_AUTO_UPDATE_DEPLOY As String = "EINVOICENETUpdateAuto.exe"
    Public FILE_NAME_AUTO_UPDATE_LISTENER As String = "EINVOICENETUpdater.exe"
    Public APP_NAME_K5NET As String = "ECUSK5NET"
    Public APP_NAME_X5NET As String = "ECUSX5NET"
    Public APP_NAME_G5NET As String = "ECUSG5NET"
    Public APP_NAME_GCT5NET As String = "ECUSG5NET_CT"
    Public EXEName As String = "EINVOICENET.vshost"
    '..:: CAC BIEN DUNG DANH CHO LOCK CHUONG TRINH
    Public Const MsgDateFormat As String = "YYYY-MM-DD HH:MM:SS"
    Public ProductKey As String
    Public isShowHSList As String
    ' Phần khai báo liên quan đến đường dẫn thư mục chứa dữ liệu localhost
    Public CONFIG_FILE As Object = "EINVOICENET.CONFIG"
    ''' <summary>
    ''' Each path ends with "/" so a value name can be appended: CONFIG_NODE_Login &amp; "UserID"
    ''' gives "Root/Login/UserID". Of these sections, the default file from CreateEinvoiceConfigFile
    ''' contains only BackUp, Login, UserInfo, Key and DialUp. WriteToFileConfig adds the others on
    ''' their first write.
    ''' </summary>
    Public CONFIG_NODE_Haiquan As String = "Root/HaiQuan/"
    Public CONFIG_NODE_Login As String = "Root/Login/"
    Public CONFIG_NODE_Login_CRM As String = "Root/LoginCRM/"
    Public CONFIG_NODE_UserInfo As String = "Root/UserInfo/"
    Public CONFIG_NODE_Backup As String = "Root/BackUp/"
    Public CONFIG_NODE_DialUp As String = "Root/DialUp/"
    Public CONFIG_NODE_VNACCS As String = "Root/VNACCS/"
    Public CONFIG_NODE_Proxy As String = "Root/Proxy/"
    Public CONFIG_NODE_Auto As String = "Root/Auto/"
    Public CONFIG_NODE_ECUSVAR As String = "Root/ECUSVAR/"
    Public CONFIG_NODE_NhapHang As String = "Root/NhapHang/"
    Public CONFIG_NODE_Key As String = "Root/Key/"
    Public CONFIG_NODE_PARSEXML As String = "Root/PARSEXML/"
    Public CONFIG_NODE_BPXL As String = "Root/BPXL/"
    ''' <summary>
    ''' Names the same element that RegReadRegistry and RegWriteRegistry use as their root, so
    ''' values written through those methods can also be read by path with readNodeFileConfig.
    ''' </summary>
    Public CONFIG_NODE_CONG_KY As String = "Root/REGISTRY/"
    '..:: KHAI BAO CAC KHOA BIEN DE MA HOA
    Public Key_MaHoa As String = "YOUR_ENCRYPTION_KEY"
    ''' <summary>
    ''' Built from AppStartupPath when the instance is created. Changing AppStartupPath later does
    ''' not update this path or the next two.
    ''' </summary>
    Public glbHelp_Full_Path As String = AppStartupPath & "\help.chm"
    Public glbHelp_Full_Path_Word As String = AppStartupPath & "\HuongDanSuDung.doc"
    Public glbTemplateXML_Path As String = AppStartupPath & "\TemplateXML"

    'Luu danh sach Form da dung
    Public ArrForm As New Collection

    'dinh dang file Attach
    Public ATTACH_FILE_FILTER_PIC As String = "Image files (*.GIF;*.BMP;*.JPG)|*.GIF;*.BMP;*.JPG"
    Public ATTACH_FILE_FILTER As String = "Type|*.txt;*.csv;*.doc;*.xls;*.jpg;*.bmp;*.tif;*.pdf;*.xml;*.docx;*.xlsx;*.jpeg;*.html;*.htm;*.gif;*.tiff"
    Public ATTACH_FILE_FILTER_EXCEL As String = "Excel files (*.XLS,*.XLSX)|*.XLS;*.XLSX"
    Public ATTACH_FILE_XML_FILTER As String = "xml files (*.xml)|*.xml"
    Public ATTACH_FILE_REPORT_TEMPLATE As String = "xml files (*.xml)|*.xml|xslt files (*.xslt)|*.xslt"
    Public ATTACH_FILE_ZIP_FILTER As String = "Zip files (*.zip)|*.zip"
    Public ATTACH_FILE_FILTER_ACCESS As String = "Access files (*.MDB)|*.MDB"
    'Phần khai báo biến liên quan đến thiết lập đường truyền 
    Public IsError_IPAddress As Boolean = False
    Public MaxTotalSize As Double = 2
    'bien kiem tra to khai
    Public IsToKhai_OK As Boolean 'kiem tra to khai truoc khi khai hoa don
    'phân bổ
    Public glbKieuPhanBo As Integer
    'Test kiem tra cac dong cua DGV
    Public ROW_HEIGHT_GRID As Integer = 19
    Public ROW_HEIGHT_GRID3 As Integer = 50
    'Phan report
    Public FONT_FILE_BARCODE As String = "FREE3OF9.TTF"
    Public FONT_NAME_BARCODE As String = "Free 3 of 9"
    'Phần Tiến trình khi truyền nhận 
    Public glbIsConfirmSignDigital As Boolean
    Public glbIsSignDigital As String
    Public glbIsSignDigitalMsg As String
    Public Key_sign_OEM As String
    'Ký số
    Public glbCertFileData As String
    Public glbDigital_Sign As String
    Public glbShowHuongDanToolTip As String
    Public isMaximize As Boolean = False
    Public MaBaoMat As String = "1234567890"
    'MÃ YÊU CẦU GỬI TRÌNH KÝ: Được lưu trong phía chuyển đổi Hóa đơn gtgt

    'Khóa lưu đường dẫn file giấy phép CA_CA
    Public Key_MA_HOA_GUI_TRINH_KY As String
    Public Key_FileCert_DN As String
    Public glbSend_TypeData As Long = 0
    Public MAX_ROW_HANG_TOKHAI As Long = 50
    Public MAX_ROW_HANG_HOADON As Long = 800
    Public MAX_ROW_HANG_MFR As Long = 20
    Public MAX_ROW_HANG_ACH As Long = 20
    Public MAX_ROW_HANG_RMR As Long = 20
    'định mức
    Public gsIsNhapDMNPL_VN As Integer
    Public gsIsNhapDMNPL As Integer
    Public glbLamTronDinhMuc As Integer = 8
    Public glLamTronDGTT As Integer = 12
    Public gsHSQuyDoiM2 As Integer = 1
    Public gbKey_TrangThai As String

    '[17/03/2018] GCV4
    Public glbThoiHanThanhKhoan As Integer = 50

    '2014 Các biến sử dụng tại phần Phân bổ hợp đồng gia công
    Public glbHDGC_ID As Long
    Public glbHDGC_TrangThai As Integer
    Public glbHDGC_SO_HD As String
    Public glbHDGC_SO_HD_HQ As String
    Public glbHDGC_NGAY_HD, glbHDGC_NGAY_HHHD As Date

    '----------------------------------------------------------------------------------
    'Cấu hình sử dụng giao diện gia công hợp đồng V4
    '----------------------------------------------------------------------------------
    Public IsApDungGCV4 As Boolean = False

    '----------------------------------------------------------------------------------
    'Cấu hình gửi Mail
    '----------------------------------------------------------------------------------
    Public glbHost_Mail As String
    Public glbServerMailName As String
    Public glbServerMailPass As String
    Public glbHost_Port As String

    '----------------------------------------------------------------------------------
    'Cấu hình phân quyền BPXL
    '----------------------------------------------------------------------------------
    'BPXL PHATHANH
    Public glbDATABASE_PARTION As String

    'Phần common message : Thông báo chung cho các phần
    Public MESSAGE_HOA_DON_DA_XUAT As String = "Hóa đơn đã được xuất,bấm vào Xem file PDF để xem file hóa đơn đã xuất"
    Public glbCHUOI_BAO_MAT As String
    ''' <summary>
    ''' Starts at 10. LoadHoaDonXacThucConfig overwrites it from MAX_INV, which becomes 0 when that
    ''' column is null or not numeric.
    ''' </summary>
    Public glbMaxInvoiceTransaction As Long = 10
    ''' <summary>
    ''' Keeps "LHD" unless LoadHoaDonXacThucConfig finds a non-empty PRE_SYSTEMCODE for the current
    ''' tax code.
    ''' </summary>
    Public glbPRE_SYSTEMCODE As String = "LHD"
    Public EVTARO_SYSTEMCODE As String = "OBVEDEX"

    ''' <summary>
    ''' Builds a SQL-login connection string from the K3 fields and opens glbConnK3. It returns True
    ''' once Open succeeds, even if the SET DATEFORMAT after it fails, because SQLExecuteSQLK3
    ''' reports its own errors. The error form shows only the server and database names from the
    ''' string.
    ''' </summary>
    Public Function SQLOpenConnK3() As Boolean
        Dim blnRS As Boolean = False
        Dim strConnStr As String = String.Empty
        Try
            glbConnK3 = New SqlClient.SqlConnection
            strConnStr = String.Format("Server={0};Database={1};User ID={2};Password={3};Trusted_Connection=False;", glbDatabaseServerK3, glbDatabaseNameK3, glbDatabaseUserK3, glbDatabasePasswordK3)
            glbConnK3.ConnectionString = strConnStr
            glbConnK3.Open()
            blnRS = True
            glbIsConnnectedK3 = blnRS
            If isAccess = False Then
                ' Makes the session read string dates in year-month-day order, so literals such as
                ' 'yyyy-mm-dd' parse the same whatever the login's language setting is. This SET
                ' statement is sent only when isAccess is False.
                SQLExecuteSQLK3("Set dateformat  ymd ")
            End If
        Catch ex As Exception
            ErrHandle(ex, "SQLOpenConnK3", "Connection string error: " & String.Format("Server={0};Database={1}", glbDatabaseServerK3, glbDatabaseNameK3))
        End Try
        Return blnRS
    End Function
    ''' <summary>
    ''' Chooses the provider from isAccess, keeps the connection string in glbSqlConnectionString,
    ''' opens glbConn and sets glbIsConnnected. Any failure is caught without logging or a form, and
    ''' the method returns False.
    ''' </summary>
    Public Function SQLOpenConn() As Boolean
        Dim blnRS As Boolean = False
        ' Cleared first, so a call that fails before building the string leaves no string from an
        ' earlier successful connection.
        glbSqlConnectionString = String.Empty
        Try
            If isAccess = False Then
                glbConn = New SqlClient.SqlConnection
                glbSqlConnectionString = String.Format("Server={0};Database={1};User ID={2};Password={3};Trusted_Connection=False;", glbDatabaseServer, glbDatabaseName, glbDatabaseUser, glbDatabasePassword)
                glbConn.ConnectionString = glbSqlConnectionString
            Else
                ' Turns the default file name into a full path under AppStartupPath. The global
                ' itself is changed, so later calls and SQLConnString see the full path.
                If glbDatabaseFile = "EINVOICENET.mdb" Then glbDatabaseFile = AppStartupPath & "\EINVOICENET.mdb"
                glbConn = New OleDb.OleDbConnection
                ' Access files are opened through the Jet 4.0 OLE DB provider with a database
                ' password.
                glbSqlConnectionString = "Provider = Microsoft.Jet.OleDB.4.0;Data Source =" & glbDatabaseFile & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
                glbConn.ConnectionString = glbSqlConnectionString
            End If
            'Chi co kieu Access phan biet chu hoa va thuong GLbCustomsAdmin & glbCustomsADMIN
            glbConn.Open()
            blnRS = True
            glbIsConnnected = blnRS
            If isAccess = False Then
                SQLExecuteSQL("Set dateformat  ymd ")
            End If
        Catch ex As Exception
        End Try
        Return blnRS
    End Function

    ''' <summary>
    ''' Returns the same connection string SQLOpenConn would build, without opening anything or
    ''' touching glbSqlConnectionString. It still rewrites a bare glbDatabaseFile to a full path.
    ''' </summary>
    Public Function SQLConnString() As String
        Dim tmpStr As String = String.Empty
        Try
            If isAccess = False Then
                tmpStr = String.Format("Server={0};Database={1};User ID={2};Password={3};Trusted_Connection=False;", glbDatabaseServer, glbDatabaseName, glbDatabaseUser, glbDatabasePassword)
                Return tmpStr
            Else
                If glbDatabaseFile = "EINVOICENET.mdb" Then glbDatabaseFile = AppStartupPath & "\EINVOICENET.mdb"
                tmpStr = "Provider = Microsoft.Jet.OleDB.4.0;Data Source =" & glbDatabaseFile & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD"
                Return tmpStr
            End If
        Catch ex As Exception
        End Try
        Return tmpStr
    End Function

    ''' <summary>
    ''' Writes the pending changes of one DataTable back through glbDataAdapter. The select text
    ''' only tells glbBuilder which table and columns to generate INSERT, UPDATE and DELETE commands
    ''' for; the rows to send come from dsData. Names are bracket-quoted, and OverwriteChanges makes
    ''' updates and deletes match on key columns only, so the last writer wins.
    ''' </summary>
    Public Function SQLUpdateDataset(ByVal strSQL As String, ByVal strTableName As String, ByVal dsData As DataSet) As Integer
        ' returns number of changed records, -1 if error
        '#caution: we do not set respective parent datatables than strTablename when updating.
        Dim intOK As Integer = -1
        Try
            glbBuilder.Dispose()
            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            glbBuilder.DataAdapter = glbDataAdapter
            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"
            ' Asking for the insert command makes the builder generate its commands from the
            ' select now, so a bad select fails here inside the Try, before any row is sent.
            strSQL = glbBuilder.GetInsertCommand().CommandText

            ' Update sends every Added, Modified and Deleted row of strTableName and returns how
            ' many rows the database reported as affected. Rows that succeed are marked unchanged
            ' afterward.
            intOK = glbDataAdapter.Update(dsData, strTableName)
        Catch ex As Exception
            ErrHandle(ex, "SQLUpdateDataset", "Table name: " & strTableName)
        End Try

        Return intOK
    End Function

    ''' <summary>
    ''' Works like SQLUpdateDataset, but while it runs each inserted row gets its new identity
    ''' written back by SQLAdapterRowUpdatedGetID. glbDataAdapter must be a SqlDataAdapter for the
    ''' handler to attach.
    ''' </summary>
    Public Function SQLUpdateDatasetGetID(ByVal strSQL As String, ByVal strTableName As String, ByVal dsData As DataSet) As Integer
        ' returns number of changed records, -1 if error
        '#caution: we do not set respective parent datatables than strTablename when updating.
        Dim intOK As Integer = -1
        Try
            ' The handler is attached per call and detached in Finally, so the identity write-back
            ' never carries over into later updates on the shared adapter.
            AddHandler CType(glbDataAdapter, SqlDataAdapter).RowUpdated, AddressOf SQLAdapterRowUpdatedGetID

            glbBuilder.Dispose()
            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            glbBuilder.DataAdapter = glbDataAdapter
            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"
            strSQL = glbBuilder.GetInsertCommand().CommandText

            intOK = glbDataAdapter.Update(dsData, strTableName)
        Catch ex As Exception
            ErrHandle(ex, "SQLUpdateDatasetGetID", "Table name: " & strTableName)
        Finally
            RemoveHandler CType(glbDataAdapter, SqlDataAdapter).RowUpdated, AddressOf SQLAdapterRowUpdatedGetID
        End Try

        Return intOK
    End Function

    ''' <summary>
    ''' Fills a new DataSet with one table named strTableName from glbConn, reopening the connection
    ''' if it was closed. It returns Nothing when never connected or after any error other than the
    ''' transport retry, so callers must test for Nothing before reading Tables(0).
    ''' </summary>
    Public Function SQLOpenDataSet(ByVal strSQL As String, ByVal strTableName As String) As DataSet
        Dim dsData As New DataSet

        Try
            If Not glbIsConnnected Then Return Nothing

            If glbConn.State = ConnectionState.Closed Then
                glbConn.Open()
            End If

            glbCommand = glbConn.CreateCommand
            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn

            glbDataAdapter.SelectCommand = glbCommand
            glbDataAdapter.Fill(dsData, strTableName)
        Catch ex As Exception
            ' An error whose message contains "A transport-level" gets one retry on the same
            ' connection. The retry runs inside the Catch, so if it fails, the exception reaches
            ' the caller without the error form.
            If ex.Message.Contains("A transport-level") Then
                glbConn.Open()
                glbCommand.CommandText = strSQL
                glbCommand.Connection = glbConn
                glbDataAdapter.SelectCommand = glbCommand
                glbDataAdapter.Fill(dsData, strTableName)
                Return dsData
            End If
            dsData = Nothing
            ErrHandle(ex, "SQLOpenDataSet", "SQL error: " & strSQL)
        End Try

        Return dsData
    End Function
    ''' <summary>
    ''' Runs a non-query on glbConn, inside trans when one is given, and returns the affected-row
    ''' count. It returns 0 when never connected and -1 on error. ExecuteNonQuery also returns -1
    ''' for statements such as SET, so -1 alone does not prove a failure.
    ''' </summary>
    Public Function SQLExecuteSQL(ByVal strSQL As String, Optional ByVal trans As SqlTransaction = Nothing) As Integer

        Dim reVal As Integer = 0

        Try
            If Not glbIsConnnected Then Return reVal

            If glbConn.State = ConnectionState.Closed Then
                glbConn.Open()
            End If
            glbCommand = glbConn.CreateCommand
            ' SqlClient rejects a command on a connection that has a pending transaction unless
            ' the command carries that transaction, so callers working inside one must pass it
            ' here.
            If trans IsNot Nothing Then
                glbCommand.Transaction = trans
            End If
            glbCommand.CommandText = strSQL
            reVal = glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            ' Retries once with a new command but does not reopen glbConn. A second failure leaves
            ' the Catch and reaches the caller.
            If ex.Message.Contains("A transport-level") Then
                glbCommand = glbConn.CreateCommand
                If trans IsNot Nothing Then
                    glbCommand.Transaction = trans
                End If
                glbCommand.CommandText = strSQL
                reVal = glbCommand.ExecuteNonQuery()

                Return reVal
            End If
            reVal = -1
            ErrHandle(ex, "SQLExecuteSQL", "SQL error: " & strSQL)
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Runs one long statement with CommandTimeout set to 60000, which the provider counts in
    ''' seconds. It skips the glbIsConnnected and closed-connection checks, so glbConn must already
    ''' be open. Failures are logged with the SQL text, and any error raised while reporting them is
    ''' ignored.
    ''' </summary>
    Public Sub SQLExecuteSQL_Timeout(ByVal strSQL As String)
        Try
            glbCommand = glbConn.CreateCommand
            glbCommand.CommandTimeout = 60000
            glbCommand.CommandText = strSQL
            glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                mdErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL")
            Catch ex1 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows. reVal
    ''' starts as a plain New Object, so after an error the caller gets that object rather than
    ''' Nothing. CheckNullNumber turns that object into 0 because it is not numeric.
    ''' </summary>
    Public Function SQLExecuteScalar(ByVal strSQL As String) As Object
        Dim reVal As Object = New Object

        Try
            If Not glbIsConnnected Then Return Nothing

            If glbConn.State = ConnectionState.Closed Then
                glbConn.Open()
            End If

            glbCommand = glbConn.CreateCommand
            glbCommand.CommandText = strSQL
            reVal = glbCommand.ExecuteScalar()
        Catch ex As Exception
            ErrHandle(ex, "SQLExecuteScalar", "SQL error: " & strSQL)
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' Reuses glbCommand as the caller left it, keeping its Transaction, instead of creating a new
    ''' command. The caller must therefore have prepared glbCommand on glbConn beforehand, for
    ''' example with the transaction of the current batch.
    ''' </summary>
    Public Function SQLExecuteScalarWithTransaction(ByVal strSQL As String) As Object
        Dim reVal As Object = New Object

        Try
            If Not glbIsConnnected Then Return Nothing

            If glbConn.State = ConnectionState.Closed Then
                glbConn.Open()
            End If
            glbCommand.CommandText = strSQL
            reVal = glbCommand.ExecuteScalar()
        Catch ex As Exception
            ErrHandle(ex, "SQLExecuteScalar", "SQL error: " & strSQL)
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' Fills from glbConnK3 through glbCommandK3 and glbDataAdapterK3. Unlike SQLOpenDataSet, it
    ''' neither reopens a closed connection nor creates the command. glbCommandK3 first exists after
    ''' SQLOpenConnK3 runs its SET DATEFORMAT through SQLExecuteSQLK3, and the adapter must be
    ''' supplied by the caller.
    ''' </summary>
    Public Function SQLOpenDataSetK3(ByVal strSQL As String, ByVal strTableName As String) As DataSet
        Dim dsData As New DataSet
        Try

            If Not glbIsConnnectedK3 Then Return Nothing
            glbCommandK3.CommandText = strSQL
            glbCommandK3.Connection = glbConnK3
            glbDataAdapterK3.SelectCommand = glbCommandK3
            glbDataAdapterK3.Fill(dsData, strTableName)
        Catch ex As Exception
            dsData = Nothing
            ErrHandle(ex, "SQLOpenDataSet", "SQL error: " & strSQL)
        End Try

        Return dsData
    End Function

    ''' <summary>
    ''' Creates a new glbCommandK3 for each statement. It returns 0 when the K3 connection was never
    ''' opened and -1 on error.
    ''' </summary>
    Public Function SQLExecuteSQLK3(ByVal strSQL As String) As Integer
        Dim reVal As Integer = 0
        Try
            If Not glbIsConnnectedK3 Then Return 0

            glbCommandK3 = glbConnK3.CreateCommand
            glbCommandK3.CommandText = strSQL
            reVal = glbCommandK3.ExecuteNonQuery()
        Catch ex As Exception
            reVal = -1
            ErrHandle(ex, "SQLExecuteSQL", "SQL error: " & strSQL)
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example, it's
    ''' becomes it''s. For Nothing, the Replace call throws, the error form is shown and "" is
    ''' returned.
    ''' </summary>
    Public Function SQLStdString(ByVal sqlValue As String) As String
        Dim reVal As String = String.Empty
        Try
            reVal = sqlValue.Replace("'", "''")
        Catch ex As Exception
            ErrHandle(ex, "SQLStdString")
        End Try
        Return reVal
    End Function

    Public Function SQLGetLastID(ByVal tableName As String) As Long
        Dim reVal As Long = 0
        Dim strSQL As String = String.Empty
        Try
            strSQL = "SELECT @@IDENTITY as ID"
            reVal = CLng(Me.CheckNullNumber(Me.SQLExecuteScalar(strSQL)))
        Catch ex As Exception
            reVal = -1
            ErrHandle(ex, "SQLGetLastID")
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Works like SQLOpenDataSet but fills a standalone DataTable and names it after the fill.
    ''' There is no transport retry here, so any error shows the form and returns Nothing.
    ''' </summary>
    Public Function SQLOpenDataTable(ByVal strSQL As String, ByVal strTableName As String) As DataTable
        Dim dtData As New DataTable
        Try

            If Not glbIsConnnected Then Return Nothing

            If glbConn.State = ConnectionState.Closed Then
                glbConn.Open()
            End If

            glbCommand = glbConn.CreateCommand
            glbCommand.CommandText = strSQL
            glbCommand.Connection = glbConn


            glbDataAdapter.SelectCommand = glbCommand
            glbDataAdapter.Fill(dtData)
            dtData.TableName = strTableName
        Catch ex As Exception
            dtData = Nothing
            ErrHandle(ex, "SQLOpenDataTable", "SQL error: " & strSQL)
        End Try
        Return dtData
    End Function

    ''' <summary>
    ''' Returns the first row, or Nothing when there are no rows. When SQLOpenDataTable returns
    ''' Nothing, reading Rows throws; that exception is reported here as well and Nothing is
    ''' returned.
    ''' </summary>
    Public Function SQLOpenFirstDataRow(ByVal strSQL As String, ByVal strTableName As String) As DataRow
        Dim reVal As DataRow
        Dim dt As DataTable
        dt = New DataTable
        Try
            dt = SQLOpenDataTable(strSQL, strTableName)

            If dt.Rows.Count > 0 Then
                reVal = dt.Rows(0)
            End If
        Catch ex As Exception
            ErrHandle(ex, "SQLOpenFirstDataRow", "SQL error: " & strSQL)
        Finally
            ' Dropping the local reference does not release the table, because the returned row
            ' still refers to it through its Table property.
            dt = Nothing
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' Runs strSQL on objects supplied by the caller, so it can share the caller's transaction,
    ''' which must already be set on sqlCommand. sqlCommand and sqlDataAdapter are disposed in
    ''' Finally whatever happens, so each call needs fresh ones; the connection stays open. Errors
    ''' are only written to the log, with no form, and give -1 for scalar and non-query or Nothing
    ''' for the set types.
    ''' </summary>
    Public Function SQLExecuteWithTransaction(ByVal strSQL As String, _
            ByVal typeExecuteSQL As clsMyAppParent.TypeExecuteSQL, _
            ByVal sqlCommand As DbCommand, _
            ByVal sqlDataAdapter As DbDataAdapter, _
            ByVal sqlConnect As DbConnection) As Object
        Dim reVal As Object = New Object
        Dim ds As New DataSet
        Dim dt As New DataTable

        Try
            If sqlConnect Is Nothing OrElse sqlCommand Is Nothing OrElse sqlDataAdapter Is Nothing Then
                reVal = Nothing
                Return reVal
            End If

            sqlCommand.CommandText = strSQL
            sqlCommand.Connection = sqlConnect

            Select Case typeExecuteSQL
                Case clsMyAppParent.TypeExecuteSQL.ExecuteScalar
                    reVal = sqlCommand.ExecuteScalar()
                Case clsMyAppParent.TypeExecuteSQL.ExecuteNonQuery
                    reVal = sqlCommand.ExecuteNonQuery()
                Case clsMyAppParent.TypeExecuteSQL.ExecuteReturnDataset
                    ' Fill without a table name calls the table "Table", so the returned DataSet
                    ' holds Tables(0) under that name.
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(ds)
                    reVal = ds
                Case clsMyAppParent.TypeExecuteSQL.ExecuteReturnDatatable
                    sqlDataAdapter.SelectCommand = sqlCommand
                    sqlDataAdapter.Fill(dt)
                    reVal = dt
                Case Else
                    MsgBox("Phương thức chưa được thực hiện.", MessageBoxButtons.OK)
                    reVal = Nothing
            End Select
        Catch ex As Exception
            mdErrorLog.WriteToErrorLog(ex.Message & vbCrLf & strSQL, ex.StackTrace, "Lỗi thực hiện truy vấn")

            Select Case typeExecuteSQL
                Case clsMyAppParent.TypeExecuteSQL.ExecuteScalar
                    reVal = -1
                Case clsMyAppParent.TypeExecuteSQL.ExecuteNonQuery
                    reVal = -1
                Case clsMyAppParent.TypeExecuteSQL.ExecuteReturnDataset
                    reVal = Nothing
                Case clsMyAppParent.TypeExecuteSQL.ExecuteReturnDatatable
                    reVal = Nothing
                Case Else
                    MsgBox("Phương thức chưa được thực hiện.", MessageBoxButtons.OK)
                    reVal = Nothing
            End Select
        Finally
            ds = Nothing
            dt = Nothing
            If sqlDataAdapter IsNot Nothing Then sqlDataAdapter.Dispose()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
        End Try

        Return reVal
    End Function


    ''' <summary>
    ''' Looks up each character in the TCVN3 string and appends the character at the same index in
    ''' the Unicode string; characters not found, such as plain ASCII, are copied unchanged. IndexOf
    ''' returns the first match, and some TCVN3 characters appear in both the lowercase and
    ''' uppercase halves, so those always come back as the lowercase letter. The two strings must
    ''' stay aligned index by index.
    ''' </summary>
    Public Function ConvertFontTCVN2Unicode(ByVal strValue As String) As String
        Dim reval As String = String.Empty
        Dim I, J As Integer
        Try
            Dim TCVN3_ALPHA As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(&HAD) & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§"

            Dim UNICODE_ALPHA_PRE As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"

            ' Nothing also equals "" in VB string comparison, so a Nothing input returns "" here
            ' too.
            If strValue = "" Then
                ConvertFontTCVN2Unicode = ""
                Exit Function
            End If

            Dim outStr As New StringBuilder(strValue.Length)

            For I = 0 To strValue.Length - 1
                J = TCVN3_ALPHA.IndexOf(strValue(I))
                If J >= 0 Then
                    outStr.Append(UNICODE_ALPHA_PRE(J))
                Else
                    outStr.Append(strValue(I))
                End If
            Next
            reval = outStr.ToString
        Catch ex As Exception
            ErrHandle(ex, "ConvertFontTCVN2Unicode")
        End Try
        Return reval
    End Function

    ''' <summary>
    ''' Reverse lookup: a Unicode letter at index J becomes the TCVN3 character at J. The TCVN3
    ''' string repeats some characters, so converting the result back with ConvertFontTCVN2Unicode
    ''' does not always give the original letter.
    ''' </summary>
    Public Function ConvertFontUnicode2TCVN(ByVal strValue As String) As String
        Dim reval As String = String.Empty
        Dim I, J As Integer
        Try
            Dim UNICODE_ALPHA_PRE As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"

            Dim TCVN3_ALPHA As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(&HAD) & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§"

            If strValue = "" Then
                ConvertFontUnicode2TCVN = ""
                Exit Function
            End If

            Dim outStr As New StringBuilder(strValue.Length)

            For I = 0 To strValue.Length - 1
                J = UNICODE_ALPHA_PRE.IndexOf(strValue(I))
                If J >= 0 Then
                    outStr.Append(TCVN3_ALPHA(J))
                Else
                    outStr.Append(strValue(I))
                End If
            Next
            reval = outStr.ToString
        Catch ex As Exception
            ErrHandle(ex, "ConvertFontUnicode2TCVN")
        End Try
        Return reval
    End Function

    ''' <summary>
    ''' Removes Vietnamese marks by index lookup into a plain-letter string of the same length. For
    ''' "Hà", 'H' is not in the table and is copied, while 'à' is at index 1 and becomes 'a', giving
    ''' "Ha". Both "Đ" and "Ð" become "D".
    ''' </summary>
    Public Function ConvertFontUnicode2Unsigned(ByVal strValue As String) As String
        Dim reval As String = String.Empty
        Dim I, J As Integer
        Try
            Dim UNICODE_ALPHA_PRE As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim UNICODE_ALPHA_PRE_CHUAN_HOA As String = "aaaaaaaaaaaaaaaaaeeeeeeeeeeeiiiiiooooooooooooooooouuuuuuuuuuuyyyyydAAAAAAAAAAAAAAAAAEEEEEEEEEEEIIIIIOOOOOOOOOOOOOOOOOUUUUUUUUUUUYYYYYDD"

            If strValue = "" Then
                ConvertFontUnicode2Unsigned = ""
                Exit Function
            End If

            Dim outStr As New StringBuilder(strValue.Length)

            For I = 0 To strValue.Length - 1
                J = UNICODE_ALPHA_PRE.IndexOf(strValue(I))
                If J >= 0 Then
                    outStr.Append(UNICODE_ALPHA_PRE_CHUAN_HOA(J))
                Else
                    outStr.Append(strValue(I))
                End If
            Next
            reval = outStr.ToString
        Catch ex As Exception
            ErrHandle(ex, "ConvertFontUnicode2Unsigned")
        End Try
        Return reval
    End Function

    ''' <summary>
    ''' Inserts one row into sysuserlog stamped with the server's clock, this machine's name and
    ''' glbSessionID. The SQL Server branch uses N'' literals and getdate() so Vietnamese text keeps
    ''' its characters; the Access branch uses plain literals and now. The statement is left in the
    ''' shared strSQL field.
    ''' </summary>
    Public Sub LogActionUser(ByVal strActionCode As String, ByVal strUserName As String, ByVal strNoiDung As String, ByVal strSessionID As String, Optional ByVal strDescription As String = "", Optional ByVal strGhichu As String = "")
        Try
            If Not isAccess Then
                ' strActionCode goes to ThaoTac, strNoiDung to MucViec, strDescription to ChungTu
                ' and strGhichu to GhiChu. The user name, action, content, description and note
                ' each have their quotes doubled first.
                strSQL = "Insert into sysuserlog(Username, ThaoTac, MucViec, ChungTu, ThoiGian, GhiChu, PCName, SessionID) " & _
                "Values (N'" & Replace(strUserName, "'", "''") & "', N'" & SQLStdString(strActionCode) & "', N'" & SQLStdString(strNoiDung) & "', N'" & SQLStdString(strDescription) & "', getdate(), N'" & SQLStdString(strGhichu) & "', '" & glbComputerName & "', '" & glbSessionID & "')"
            Else
                strSQL = "Insert into sysuserlog(Username, ThaoTac, MucViec, ChungTu, ThoiGian, GhiChu, PCName, SessionID) " & _
                "Values ('" & Replace(strUserName, "'", "''") & "','" & Replace(strActionCode, "'", "''") & "', '" & Replace(strNoiDung, "'", "''") & "', '" & Replace(strDescription, "'", "''") & "', now, '" & Replace(strGhichu, "'", "''") & "', '" & glbComputerName & "', '" & glbSessionID & "')"
            End If
            SQLExecuteSQL(strSQL)
        Catch ex As Exception
            ErrHandle(ex, "LogActionUser")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the message, stack trace and title to the error log, then blocks on a modal
    ''' frmErrHandle. CheckFont runs on every call, so the dialog title follows the current Windows
    ''' caption-font settings. Nearly every helper here ends its Catch with this call, so a failing
    ''' database call stops the calling thread until the user closes the form.
    ''' </summary>
    Public Sub ErrHandle(ByVal exEception As Exception, ByVal strTitle As String, Optional ByVal strErrorMessage As String = "")
        mdErrorLog.WriteToErrorLog(strErrorMessage & vbCrLf & exEception.Message, exEception.StackTrace, strTitle)
        Dim frmE As New frmErrHandle
        frmE.title = strTitle
        frmE.ex = exEception
        frmE.msgError = strErrorMessage
        Me.CheckFont()
        Me.SetFontTitleForm(frmE)
        frmE.ShowDialog()
    End Sub

    Public Sub Load_Registry()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Maps the hive enum to its root key, opens Key read-only and returns the value as text. A
    ''' missing key or value gives "", and a hive value not listed falls back to ClassesRoot.
    ''' </summary>
    Public Function RegReadRegistryK3(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Dim reVal As String = String.Empty
        Try
            Dim regKH As RegistryKey = Registry.ClassesRoot
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    regKH = Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    regKH = Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    regKH = Registry.CurrentUser

                Case RegistryHive.DynData
                    regKH = Registry.DynData

                Case RegistryHive.LocalMachine
                    regKH = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    regKH = Registry.PerformanceData

                Case RegistryHive.Users
                    regKH = Registry.Users

            End Select

            Dim regK As RegistryKey = regKH.OpenSubKey(Key)

            If Not regK Is Nothing Then
                reVal = CStr(regK.GetValue(ValueName))
            End If

        Catch ex As Exception
            ErrHandle(ex, "RegReadRegistryK3")
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' Reads from the XML config file, not the Windows registry, whatever Hive is given. Key and
    ''' ValueName are upper-cased into a path, so Key "Login" and ValueName "User" read
    ''' Root/REGISTRY/LOGIN/USER. An absent node or empty text returns defaultValue.
    ''' RegWriteRegistry writes the same paths.
    ''' </summary>
    Public Function RegReadRegistry(ByVal Hive As Object, ByVal Key As String, ByVal ValueName As String, Optional ByVal defaultValue As String = "") As String
        Dim reVal As String = String.Empty

        Try
            Dim xmlDocFaHai As New XmlDocument
            Call createFileConfigIfNotExists()
            xmlDocFaHai.Load(AppStartupPath & "\" & CONFIG_FILE)
            ValueName = "Root/REGISTRY/" & UCase(Key) & "/" & UCase(ValueName)

            Dim xmlNode As XmlNode = xmlDocFaHai.SelectSingleNode(ValueName)
            If xmlNode IsNot Nothing Then
                reVal = xmlNode.InnerText
            End If

            If reVal = String.Empty Then reVal = defaultValue

        Catch ex As Exception
            ErrHandle(ex, "RegReadRegistry")
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' Returns the bytes of a binary registry value as two uppercase hex digits each followed by a
    ''' space, so bytes 0x54 and 0x00 give "54 00 ". CheckFont passes this text to ConvertHex2ASCII.
    ''' A value that is not a byte array fails the cast and is reported through ErrHandle.
    ''' </summary>
    Public Function RegReadRegistry_Binary(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Dim reVal As String = String.Empty
        Try
            Dim regKH As RegistryKey = Registry.ClassesRoot

            Select Case Hive
                Case RegistryHive.ClassesRoot
                    regKH = Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    regKH = Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    regKH = Registry.CurrentUser

                Case RegistryHive.DynData
                    regKH = Registry.DynData

                Case RegistryHive.LocalMachine
                    regKH = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    regKH = Registry.PerformanceData

                Case RegistryHive.Users
                    regKH = Registry.Users

            End Select

            Dim regK As RegistryKey = regKH.OpenSubKey(Key)
            Dim bytArr As Byte() = Nothing
            If Not regK Is Nothing Then
                bytArr = CType(regK.GetValue(ValueName), Byte())
                regK.Close()
            End If
            Dim i As Long
            ' A missing key or value gives "". The loop assumes a value that exists is binary.
            If bytArr Is Nothing Then Return reVal
            For i = 0 To bytArr.Length - 1
                reVal = reVal + String.Format("{0:X2} ", bytArr(i))
            Next i
        Catch ex As Exception
            ErrHandle(ex, "RegReadRegistry_Binary")
        End Try

        Return reVal
    End Function


    ' Ghi du lieu vao registry
    Public Function RegWriteRegistry(ByVal ParentKeyHive As Object, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        ' Stores Value in the XML config file, not the registry. It creates Root/REGISTRY, then
        ' the SubKeyName element, then the ValueName element, each only when missing, and
        ' upper-cases all three names so RegReadRegistry finds them. The file is saved on every
        ' call. Any exception, such as a file without a Root element, returns False without the
        ' error form.
        Try
            Dim xmlDocFaHai As New XmlDocument
            Call createFileConfigIfNotExists()
            xmlDocFaHai.Load(AppStartupPath & "\" & CONFIG_FILE)

            Dim strSelect As String
            Dim xmlNodeN As XmlNode
            Dim xmlNode As XmlNode

            strSelect = "Root/" & UCase("Registry")
            xmlNodeN = xmlDocFaHai.SelectSingleNode("Root")
            xmlNode = xmlDocFaHai.SelectSingleNode(strSelect)
            If xmlNode Is Nothing Then
                Dim xmlChildNode As XmlNode
                xmlChildNode = xmlDocFaHai.CreateElement(UCase("Registry"))
                xmlNodeN.AppendChild(xmlChildNode)
            End If

            strSelect = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName)
            xmlNodeN = xmlDocFaHai.SelectSingleNode("Root/" & UCase("Registry"))
            xmlNode = xmlDocFaHai.SelectSingleNode(strSelect)
            If xmlNode Is Nothing Then
                Dim xmlChildNode As XmlNode
                xmlChildNode = xmlDocFaHai.CreateElement(UCase(SubKeyName))
                xmlNodeN.AppendChild(xmlChildNode)
            End If

            strSelect = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName) & "/" & UCase(ValueName)
            xmlNodeN = xmlDocFaHai.SelectSingleNode("Root/" & UCase("Registry") & "/" & UCase(SubKeyName))
            xmlNode = xmlDocFaHai.SelectSingleNode(strSelect)
            If xmlNode Is Nothing Then
                Dim xmlChildNode As XmlNode
                xmlChildNode = xmlDocFaHai.CreateElement(UCase(ValueName))
                ' Value is converted to text by late binding when it is assigned to InnerText.
                xmlChildNode.InnerText = Value
                xmlNodeN.AppendChild(xmlChildNode)
            Else
                xmlNode.InnerText = Value
            End If

            xmlDocFaHai.Save(AppStartupPath & "\" & CONFIG_FILE)
            RegWriteRegistry = True


        Catch ex As Exception
            RegWriteRegistry = False
        End Try
    End Function
    ''' <summary>
    ''' Nothing and DBNull give ""; any other value gives its ToString.
    ''' </summary>
    Public Function CheckNullString(ByVal objValue As Object) As String
        Dim reVal As String = String.Empty
        If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) Then
            reVal = objValue.ToString
        End If
        Return reVal
    End Function

    ''' <summary>
    ''' Same lookup as RegReadRegistryK3, with errors reported under this method's own title.
    ''' </summary>
    Public Function GetRegistryKey(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Dim reVal As String = String.Empty
        Try
            Dim regKH As RegistryKey = Registry.ClassesRoot
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    regKH = Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    regKH = Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    regKH = Registry.CurrentUser

                Case RegistryHive.DynData
                    regKH = Registry.DynData

                Case RegistryHive.LocalMachine
                    regKH = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    regKH = Registry.PerformanceData

                Case RegistryHive.Users
                    regKH = Registry.Users

            End Select

            Dim regK As RegistryKey = regKH.OpenSubKey(Key)

            If Not regK Is Nothing Then
                reVal = CStr(regK.GetValue(ValueName))
            End If

        Catch ex As Exception
            ErrHandle(ex, "GetRegistryKey")
        End Try

        Return reVal
    End Function

    ''' <summary>
    ''' True when Key opens read-only under the chosen hive; none of the key's values are read.
    ''' </summary>
    Public Function RegistryCheck(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String) As Boolean
        Dim reVal As Boolean = False
        Try
            Dim regKH As RegistryKey = Registry.ClassesRoot

            Select Case Hive
                Case RegistryHive.ClassesRoot
                    regKH = Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    regKH = Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    regKH = Registry.CurrentUser

                Case RegistryHive.DynData
                    regKH = Registry.DynData

                Case RegistryHive.LocalMachine
                    regKH = Registry.LocalMachine

                Case RegistryHive.PerformanceData
                    regKH = Registry.PerformanceData

                Case RegistryHive.Users
                    regKH = Registry.Users
            End Select

            Dim regK As RegistryKey = regKH.OpenSubKey(Key)
            reVal = regK IsNot Nothing
        Catch ex As Exception
            ErrHandle(ex, "RegistryCheck")
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Converts only numeric input: "0" gives False and "1" or "2" gives True, while Nothing,
    ''' DBNull and text such as "yes" give False.
    ''' </summary>
    Public Function CheckNullBoolean(ByVal objValue As Object) As Boolean
        Dim reVal As Boolean = False
        Try
            If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) AndAlso IsNumeric(objValue) Then
                reVal = CBool(objValue)
            End If
        Catch ex As Exception
            ErrHandle(ex, "CheckNullBoolean")
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull and anything IsNumeric rejects, and CDbl of the value
    ''' otherwise, so "12.5" gives 12.5 and "abc" gives 0. Parsing follows the current culture's
    ''' decimal separator.
    ''' </summary>
    Public Function CheckNullNumber(ByVal objValue As Object) As Double
        Dim reVal As Double = 0
        Try
            If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) AndAlso IsNumeric(objValue) Then
                reVal = CDbl(objValue)
            End If
        Catch ex As Exception
            ErrHandle(ex, "CheckNullNumber")
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Returns strDefaultValue for DBNull, Nothing or empty text, and ToString otherwise; for
    ''' example, DBNull with default "LHD" gives "LHD". A value VB cannot convert to String makes
    ''' the cast throw, which shows the error form and returns "".
    ''' </summary>
    Public Function CheckNullValueSetDefault(ByVal objValue As Object, ByVal strDefaultValue As String) As String
        Dim reVal As String = String.Empty
        Try
            If IsDBNull(objValue) OrElse String.IsNullOrEmpty(CType(objValue, String)) OrElse objValue = "" Then
                reVal = strDefaultValue
            Else
                reVal = objValue.ToString
            End If
        Catch ex As Exception
            ErrHandle(ex, "CheckNullValueSetDefault")
        End Try
        Return reVal
    End Function


    ''' <summary>
    ''' Reads year, month and day at the positions where YYYY, MM and DD first occur in the
    ''' upper-cased format, then parses "yyyy-MM-dd" with DateValue. For format "dd/mm/yyyy", the
    ''' day comes from index 0, the month from 3 and the year from 6. Any time part is dropped.
    ''' There is no Try, so a string too short for those positions throws to the caller.
    ''' </summary>
    Public Function StringToDate(ByVal strDate As String, ByVal strFormat As String) As Date
        Dim MsgFormat As String = strFormat.ToUpper
        Return DateValue(strDate.Substring(MsgFormat.IndexOf("YYYY"), 4) & "-" & _
                         strDate.Substring(MsgFormat.IndexOf("MM"), 2) & "-" & _
                         strDate.Substring(MsgFormat.IndexOf("DD"), 2))
    End Function

    ''' <summary>
    ''' Expects at least 14 characters laid out as yyyyMMddHHmmss and joins them as "yyyy-MM-dd
    ''' HH:mm:ss" before CDate. A shorter input makes Substring throw to the caller.
    ''' </summary>
    Public Function StringToDateTimeYYYYMMDDHHMMSS(ByVal strDate As String) As Date
        Dim MsgFormat As String = strDate.Substring(0, 4) & "-" & _
                         strDate.Substring(4, 2) & "-" & _
                         strDate.Substring(6, 2)

        If strDate.Substring(8, 2) <> "" Then
            MsgFormat += " " & strDate.Substring(8, 2)
        Else
            MsgFormat += " " & "00"
        End If

        If strDate.Substring(10, 2) <> "" Then
            MsgFormat += ":" & strDate.Substring(10, 2)
        Else
            MsgFormat += ":" & "00"
        End If

        ' Only the seconds are trimmed, so two spaces in that position become "00".
        If strDate.Substring(12, 2).Trim <> "" Then
            MsgFormat += ":" & strDate.Substring(12, 2)
        Else
            MsgFormat += ":" & "00"
        End If
        StringToDateTimeYYYYMMDDHHMMSS = CDate(MsgFormat)
    End Function

    ''' <summary>
    ''' Builds the same "yyyy-MM-dd HH:mm:ss" text as StringToDateTimeYYYYMMDDHHMMSS but does not
    ''' parse it, so an invalid date passes through unchecked.
    ''' </summary>
    Public Function StringDateYYYYMMDDHHMMSSToStringDate(ByVal strDate As String) As String
        Dim reVal As String = String.Empty
        Dim MsgFormat As String = strDate.Substring(0, 4) & "-" & _
                         strDate.Substring(4, 2) & "-" & _
                         strDate.Substring(6, 2)

        If strDate.Substring(8, 2) <> "" Then
            MsgFormat += " " & strDate.Substring(8, 2)
        Else
            MsgFormat += " " & "00"
        End If

        If strDate.Substring(10, 2) <> "" Then
            MsgFormat += ":" & strDate.Substring(10, 2)
        Else
            MsgFormat += ":" & "00"
        End If

        If strDate.Substring(12, 2).Trim <> "" Then
            MsgFormat += ":" & strDate.Substring(12, 2)
        Else
            MsgFormat += ":" & "00"
        End If

        Return MsgFormat
    End Function

    ''' <summary>
    ''' Swaps the parts around the first and last "/" without padding, so "d/m/yyyy" gives
    ''' "yyyy-m-d". A string with no "/" makes Substring throw.
    ''' </summary>
    Public Function StrDateDDMMYYYYToStrDateYYYYMMDD(ByVal strDate As String) As String
        Dim reVal As String = String.Empty
        'Convert 01/12/2008
        reVal = strDate.Substring(strDate.LastIndexOf("/") + 1) & "-" & strDate.Substring(strDate.IndexOf("/") + 1, strDate.LastIndexOf("/") - strDate.IndexOf("/") - 1) & "-" & strDate.Substring(0, strDate.IndexOf("/"))

        Return reVal
    End Function

    ''' <summary>
    ''' Writes a default config file, replacing any existing one. It contains BackUp, Login,
    ''' UserInfo, Key and DialUp sections, with the database server set to this machine's name.
    ''' Within this class, only createFileConfigIfNotExists calls it, and only when the file is
    ''' missing.
    ''' </summary>
    Public Sub CreateEinvoiceConfigFile()
        Dim xmlDocFaHai As New XmlDocument

        Dim originalStr As String = ""
        originalStr = originalStr & "<Root>"
        originalStr = originalStr & "<BackUp>"
        originalStr = originalStr & "<KhoangThoiGianBackUp>7</KhoangThoiGianBackUp>"
        originalStr = originalStr & "<NhacNhoBackUp>1</NhacNhoBackUp>"
        originalStr = originalStr & "<Directory></Directory>"
        originalStr = originalStr & "<Date></Date>"
        originalStr = originalStr & "<DateStartUse></DateStartUse>"
        originalStr = originalStr & "</BackUp>"
        originalStr = originalStr & "<Login>"
        originalStr = originalStr & "<cboMDS>0</cboMDS>"
        originalStr = originalStr & "<DataBaseName>EINVOICENET</DataBaseName>"
        originalStr = originalStr & "<DBServerName>" & glbComputerName & "</DBServerName>"
        originalStr = originalStr & "<gsUserName>Root</gsUserName>"
        originalStr = originalStr & "<txtDatabasePassword></txtDatabasePassword>"
        originalStr = originalStr & " <txtFileAccess></txtFileAccess>"
        originalStr = originalStr & "<UserID>sa</UserID>"
        originalStr = originalStr & "<VanUserName></VanUserName>"

        originalStr = originalStr & "</Login>"
        originalStr = originalStr & "<UserInfo>"
        originalStr = originalStr & "<DiaChiDNGC></DiaChiDNGC>"
        originalStr = originalStr & "<DiaChiDNGCCurr></DiaChiDNGCCurr>"
        originalStr = originalStr & "<DT_NLH></DT_NLH>"
        originalStr = originalStr & "<DTFAXDNGC></DTFAXDNGC>"
        originalStr = originalStr & "<DTFAXDNGCCurr></DTFAXDNGCCurr>"
        originalStr = originalStr & "<EMail></EMail>"
        originalStr = originalStr & "<Key_MADN></Key_MADN>"
        originalStr = originalStr & "<Key_MADNCurr></Key_MADNCurr>"
        originalStr = originalStr & "<Key_TenDN></Key_TenDN>"
        originalStr = originalStr & "<Key_TenDNCurr></Key_TenDNCurr>"
        originalStr = originalStr & "<LaDaiLy></LaDaiLy>"
        originalStr = originalStr & "<NguoiLH></NguoiLH>"
        originalStr = originalStr & "<Key_SoTKNH></Key_SoTKNH>"
        originalStr = originalStr & "<Key_TenTKNH></Key_TenTKNH>"
        originalStr = originalStr & "<Key_TenNH></Key_TenNH>"
        originalStr = originalStr & "<Key_Log>0</Key_Log>"
        originalStr = originalStr & "<Key_TrangThai>0</Key_TrangThai>"
        originalStr = originalStr & "</UserInfo>"
        originalStr = originalStr & "<Key>"
        originalStr = originalStr & "<ProductKey></ProductKey>"
        originalStr = originalStr & "</Key>"
        originalStr = originalStr & "<DialUp>"
        originalStr = originalStr & "<IPServer></IPServer>"
        originalStr = originalStr & "<IPServer_Webservice></IPServer_Webservice>"
        originalStr = originalStr & "<IsProxy></IsProxy>"
        originalStr = originalStr & "<ProxyAdd></ProxyAdd>"
        originalStr = originalStr & "<ProxyPort></ProxyPort>"
        originalStr = originalStr & "<ProxyUser></ProxyUser>"
        originalStr = originalStr & "<ProxyPassWord></ProxyPassWord>"
        originalStr = originalStr & "<TuDongLayIP>1</TuDongLayIP>"
        originalStr = originalStr & "</DialUp>"
        originalStr = originalStr & "</Root>"

        xmlDocFaHai.LoadXml(originalStr)

        xmlDocFaHai.Save(AppStartupPath & "\" & CONFIG_FILE)
    End Sub

    ''' <summary>
    ''' Sets the text of the node at nameNode, creating the node if missing, then saves the file.
    ''' nameNode is split at its last "/" into a parent path and a leaf, so "Root/DialUp/IPServer"
    ''' gives parent "Root/DialUp" and leaf "IPServer". A missing parent is created directly under
    ''' Root, named by the path with "Root/" removed, so paths should be Root, one section and one
    ''' leaf. Errors are ignored and nothing is saved.
    ''' </summary>
    Public Sub WriteToFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String, ByVal valueNode As String)
        Dim strNodeName As String
        Try
            Dim oNode As XmlNode = oXml.SelectSingleNode(nameNode)

            If oNode Is Nothing Then
                'add new element
                Dim saveStr As String = nameNode
                Dim strArr = Split(nameNode, "/")
                nameNode = strArr(UBound(strArr))
                strNodeName = Replace(saveStr, "/" & nameNode, "")
                oNode = oXml.CreateNode(XmlNodeType.Element, nameNode, "")
                oNode.InnerText = valueNode

                Dim oNodeSelect As XmlNode = oXml.SelectSingleNode(strNodeName)

                If oNodeSelect Is Nothing Then
                    'add thêm node ko tồn tại.
                    Dim rootNode As XmlNode = oXml.SelectSingleNode("Root")
                    oNodeSelect = oXml.CreateNode(XmlNodeType.Element, Replace(strNodeName, "Root/", ""), "")
                    rootNode.AppendChild(oNodeSelect)
                End If
                oNodeSelect.AppendChild(oNode)
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)

            Else
                'update value
                oNode.InnerText = valueNode
                oXml.Save(AppStartupPath & "\" & CONFIG_FILE)
            End If
        Catch ex As Exception
            'Chưa tạo thành công file config
        End Try
    End Sub

    ''' <summary>
    ''' Loads the file, creating it first if absent, and hands the document to WriteToFileConfig,
    ''' which saves it.
    ''' </summary>
    Public Sub writeNodeFileConfig(ByVal nameNode As String, ByVal valueNode As String)
        'NAP NODE KIEM TRA FILE CONFIG TON TAI
        Try
            Dim xmlDocFaHai As New XmlDocument
            Call createFileConfigIfNotExists()
            xmlDocFaHai.Load(AppStartupPath & "\" & CONFIG_FILE)
            WriteToFileConfig(xmlDocFaHai, nameNode, valueNode)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the node, Nothing when the node is absent, and "" only when the
    ''' XPath selection itself throws.
    ''' </summary>
    Public Function readFormFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String) As String
        Dim reVal As String
        Try
            Dim oNode As XmlNode = oXml.SelectSingleNode(nameNode)
            If oNode IsNot Nothing Then
                reVal = Trim(oNode.InnerText)
            End If
        Catch ex As Exception
            reVal = ""
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Reloads the whole file on each call. To read many nodes, load the document once and call
    ''' readFormFileConfig for each node.
    ''' </summary>
    Public Function readNodeFileConfig(ByVal nameNode As String) As String
        Dim reVal As String
        Try
            Dim xmlDocFaHai As New XmlDocument
            Call createFileConfigIfNotExists()
            xmlDocFaHai.Load(AppStartupPath & "\" & CONFIG_FILE)
            reVal = readFormFileConfig(xmlDocFaHai, nameNode)
        Catch ex As Exception
            reVal = ""
        End Try
        Return reVal
    End Function

    ''' <summary>
    ''' Checks only that the file exists. An existing file with missing sections is left as it is,
    ''' and the writers add sections on demand.
    ''' </summary>
    Public Sub createFileConfigIfNotExists()
        If Not FileExists(AppStartupPath & "\" & CONFIG_FILE) Then
            'TIEN HANH TAO FILE
            CreateEinvoiceConfigFile()
        End If
    End Sub

    ''' <summary>
    ''' Starts path through the shell, so a document opens in its associated program just as an
    ''' executable runs. Close only releases this Process object and leaves the started program
    ''' running.
    ''' </summary>
    Public Sub CallProcess(ByVal path As String)
        Dim proc As New Process
        Try
            proc.StartInfo.FileName = path
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            proc.Start()
            proc.Close()
        Catch ex As Exception
            ErrHandle(ex, "CallProcess")
        End Try
    End Sub

    ''' <summary>
    ''' name is the process name without ".exe". Every match is killed; the first one that cannot be
    ''' killed stops the loop and shows the error form.
    ''' </summary>
    Public Sub KillProcess(ByVal name As String)
        Try
            Dim ps As System.Diagnostics.Process()
            ps = System.Diagnostics.Process.GetProcessesByName(name)
            For Each p As System.Diagnostics.Process In ps
                p.Kill()
            Next
        Catch ex As Exception
            ErrHandle(ex, "KillProcess")
        End Try
    End Sub
    'Để check dữ liệu trần khi ghi vào XML 
    Public Enum MyDataType As Integer
        StringType = 1
        NumericType = 2
        DateType = 3
        NumericType0 = 4
    End Enum
    ''' <summary>
    ''' Returns "" when the value fails its type check, so a non-numeric number or an unparseable
    ''' date is written as an empty element. A date must be laid out like MsgDateFormat, with the
    ''' year at index 0, the month at 5 and the day at 8. It comes back as CStr of the date in the
    ''' current culture.
    ''' </summary>
    Public Function XMLData(ByVal strValue As String, ByVal enumDataType As MyDataType) As String
        XMLData = String.Empty
        Select Case enumDataType
            Case MyDataType.StringType
                If Len(strValue) > 0 Then
                    XMLData = Trim(strValue)
                    ' "&" is replaced first so the entities added next are not escaped again. For
                    ' example, "a<b&c" becomes "a&lt;b&amp;c".
                    XMLData = Replace(XMLData, "&", "&amp;")
                    XMLData = Replace(XMLData, ">", "&gt;")
                    XMLData = Replace(XMLData, "<", "&lt;")
                End If
            Case MyDataType.NumericType
                If IsNumeric(strValue) Then
                    XMLData = strValue
                End If
            Case MyDataType.DateType
                If IsDate(strValue) Then
                    XMLData = CStr(StringToDate(strValue, MsgDateFormat))
                End If
            Case MyDataType.NumericType0
                If IsNumeric(strValue) Then
                    XMLData = strValue
                End If
        End Select
    End Function

    ''' <summary>
    ''' Takes the place of Interaction.MsgBox inside this class. It shows frmMsgBox modally with its
    ''' title font adjusted and returns the form's ResultMessage. Calls that pass
    ''' MessageBoxButtons.OK hand over its numeric value, 0, as the style.
    ''' </summary>
    Public Function MsgBox(ByVal strMessage As String, ByVal lngStyleMessage As Long, Optional ByVal btnDefault As Long = 0) As Long
        Dim frmMsg As New frmMsgBox()
        frmMsg.Message = strMessage
        frmMsg.StyleMessage = lngStyleMessage
        frmMsg.DefaultCommand = btnDefault
        Me.SetFontTitleForm(frmMsg)
        frmMsg.ShowDialog()
        MsgBox = frmMsg.ResultMessage
        frmMsg.Dispose()
    End Function

    ''' <summary>
    ''' Decides from the Windows caption and status font names whether form titles and tooltips can
    ''' show Unicode text. Each binary value becomes hex through RegReadRegistry_Binary, and
    ''' ConvertHex2ASCII keeps the non-zero bytes as characters, so a UTF-16 name starting 54 00 61
    ''' 00 reads as "Ta". A listed font sets the Unicode flag; Trebuchet MS also sets the TCVN3
    ''' flag, which makes the title setters strip accents; an unlisted font clears both flags.
    ''' </summary>
    Public Sub CheckFont()
        ' Check tieu de
        Dim tmp1 As String = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "CaptionFont")
        tmp1 = ConvertHex2ASCII(tmp1)
        tmp1 = tmp1.ToUpper
        If tmp1.IndexOf("TAHOMA") > 0 Then
            ' Fonts other than Trebuchet MS leave the TCVN3 flag as an earlier call set it.
            glbIsFontUnicode_FormTitle = True
        ElseIf tmp1.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf tmp1.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf tmp1.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf tmp1.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf tmp1.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = True
        Else
            glbIsFontUnicode_FormTitle = False
            glbIsFontUnicodeTCVN3_FormTitle = False
        End If

        ' Check cac ToolTip
        Dim tmp2 As String = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "StatusFont")
        tmp2 = ConvertHex2ASCII(tmp2)
        tmp2 = tmp2.ToUpper

        If tmp2.IndexOf("TAHOMA") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf tmp2.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf tmp2.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf tmp2.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf tmp2.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf tmp2.IndexOf("MS SANS SERIF") > 0 Then
            'Windows XP
            If My.Computer.Info.OSFullName.ToUpper.IndexOf("WINDOWS XP") > 0 Then
                glbIsFontUnicode_ToolTip = False
            Else
                glbIsFontUnicode_ToolTip = True
            End If
        ElseIf tmp2.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_ToolTip = True
            glbIsFontUnicode_ToolTip = True
        Else
            glbIsFontUnicode_ToolTip = False
            glbIsFontUnicodeTCVN3_ToolTip = False
        End If
    End Sub

    '..:: KHAI BAO CAC HAM LAM VIEC VOI UNICODE-VNI ::...
    Public Sub SetFontTitleForm(ByVal frm As Form, Optional ByVal isTitleChange As Boolean = False)
        ' When titles cannot show Unicode, converts frm.Text to TCVN3. The five listed dialogs are
        ' converted on every call. Any other form is converted once and the result is cached in
        ' ArrForm under its Name, and later calls assign the cached title, so a title changed at
        ' run time is replaced by the first one. When both title flags are set, accents are
        ' stripped instead. Errors are ignored.
        Try
            If Not glbIsFontUnicode_FormTitle Then
                If frm.Name = "frmHoiDeTiepTuc" Or frm.Name = "frmMsgBox" Or frm.Name = "frmShowMessage" Or frm.Name = "frmSendError" Or frm.Name = "frmErrHandle" Then
                    frm.Text = Me.ConvertFontUnicode2TCVN(frm.Text)
                Else
                    If Not ArrForm.Contains(frm.Name) Then
                        frm.Text = Me.ConvertFontUnicode2TCVN(frm.Text)
                        ArrForm.Add(frm.Text, frm.Name)
                    Else
                        frm.Text = ArrForm.Item(frm.Name).ToString
                    End If
                End If
            End If
            If glbIsFontUnicode_FormTitle = True And glbIsFontUnicodeTCVN3_FormTitle = True Then
                frm.Text = Me.ConvertFontUnicode2Unsigned(frm.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites tooltips to TCVN3 only for controls placed directly on the form whose type name is
    ''' exactly System.Windows.Forms.ToolStrip. Subclasses such as MenuStrip and StatusStrip, and
    ''' strips nested inside panels, are skipped. The items are reached by late binding.
    ''' </summary>
    Public Sub SetToolTipFont(ByVal frm As Form)
        Dim I As Integer
        If Not glbIsFontUnicode_ToolTip Then
            For Each obj As Object In frm.Controls
                If obj.GetType.ToString = "System.Windows.Forms.ToolStrip" Then
                    For I = 0 To obj.items.count - 1
                        obj.items(I).toolTipText = ConvertFontUnicode2TCVN(obj.items(I).tooltiptext)
                    Next
                End If
            Next
        End If
    End Sub

    ' Them cac control vao Collection
    Public Sub AddControlInForm(ByVal ctrlCollection As Control.ControlCollection, ByRef controlList As List(Of Object))
        ' Works depth-first: each control is added before its children, so parents appear in the
        ' list ahead of the controls they contain.
        For Each ctrl As Control In ctrlCollection
            controlList.Add(ctrl)
            ' Kiem tra neu Control co su dung Control khac thi goi de quy de hien thi vao List
            If ctrl.HasChildren Then
                AddControlInForm(ctrl.Controls, controlList)
            End If
        Next
    End Sub

    ' Tim kiem Ctr trong Form
    Public Function FindControlInForm(ByVal ctrlCollection As Control.ControlCollection, ByVal controlName As String) As Object
        ' Returns the last control in that depth-first order whose Name matches exactly, or
        ' Nothing when none matches.
        Dim ctrs As New List(Of Object)
        Dim myCtrl As Control
        Try
            AddControlInForm(ctrlCollection, ctrs)

            For Each ctr As Control In ctrs
                If (ctr.Name = controlName) Then
                    myCtrl = ctr
                End If
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return myCtrl
    End Function


    ''' <summary>
    ''' Applies the same TCVN3 rule as SetToolTipFont to one control's tooltip.
    ''' </summary>
    Public Sub SetToolTipFontControl(ByVal ttp As System.Windows.Forms.ToolTip, ByVal ctl As Control, ByVal strTitle As String)
        If Not glbIsFontUnicode_ToolTip Then
            ttp.SetToolTip(ctl, Me.ConvertFontUnicode2TCVN(strTitle))
        Else
            ttp.SetToolTip(ctl, strTitle)
        End If
    End Sub

    ''' <summary>
    ''' Removes every "00" pair, then the spaces, then reads two hex digits at a time as one
    ''' character: "54 00 61 00 " becomes "54  61  ", then "5461", then "Ta". Removing "00" while
    ''' the spaces still separate the bytes keeps a match from spanning two bytes.
    ''' </summary>
    Private Function ConvertHex2ASCII(ByVal hexValue As String) As String
        Dim I As Integer
        Dim strHex As String = hexValue
        Dim strChar As String
        Dim strASCII As String
        strHex = strHex.Replace("00", "")
        strHex = strHex.Replace(" ", "")
        strASCII = ""
        For I = 1 To Len(strHex) Step 2
            strChar = Mid(strHex, I, 2)
            strASCII = strASCII & Chr(CInt(Val("&h" & strChar)))
        Next
        ConvertHex2ASCII = strASCII
    End Function

    Private Sub SQLAdapterRowUpdatedGetID(ByVal sender As Object, ByVal e As SqlRowUpdatedEventArgs)
        ' Only an inserted row gets a new identity: @@IDENTITY, the last one made on this connection.
        If e.StatementType <> StatementType.Insert Then Return
        ' Shares the row's connection and transaction, because SqlClient rejects a command that
        ' lacks the pending transaction of its connection.
        Dim cmd As New SqlClient.SqlCommand("SELECT @@IDENTITY", e.Command.Connection)
        cmd.Transaction = e.Command.Transaction
        ' The identity goes into a column named after the table plus "ID"; for a table named
        ' "Invoice" that is "InvoiceID". A table without such a column throws here.
        e.Row(e.Row.Table.TableName & "ID") = cmd.ExecuteScalar()
        e.Row.AcceptChanges()
        cmd.Dispose()
    End Sub
    ''' <summary>
    ''' Writes Value as text under a fixed vendor key below HKEY_LOCAL_MACHINE\Software, at
    ''' AppName\Section. Writing there usually needs administrator rights. The Boolean result of
    ''' RegWriteRegistryWin is dropped, so a failure shows only through the error form.
    ''' </summary>
    Public Sub SaveSetHLM(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        Me.RegWriteRegistryWin(RegistryHive.LocalMachine, "Software\EVTARO\" & AppName & "\" & Section, Key, CStr(Value))
    End Sub
    ''' <summary>
    ''' Reads from the same place; a missing key, a missing value or an empty string returns
    ''' sDefault.
    ''' </summary>
    Public Function GetSetHLM(ByVal sAppName As String, ByVal sSection As String, ByVal sKey As String, Optional ByVal sDefault As String = "") As String
        Dim sResult As String
        sResult = Me.RegReadRegistryWin(RegistryHive.LocalMachine, "Software\EVTARO\" & sAppName & "\" & sSection, sKey)
        If sResult = "" Then
            sResult = sDefault
        End If
        GetSetHLM = sResult
    End Function
    ''' <summary>
    ''' Opens SubKeyName read-only and returns the value as text, or "" when the key or value is
    ''' absent. On error it shows the form, ignores any failure of the form itself, and returns "".
    ''' </summary>
    Public Function RegReadRegistryWin(ByVal Hive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String) As String
        Dim rootKey As RegistryKey = Registry.ClassesRoot
        Dim regKey As RegistryKey, valtxt As String = ""
        Try
            Select Case Hive
                Case RegistryHive.ClassesRoot
                    rootKey = Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    rootKey = Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    rootKey = Registry.CurrentUser

                Case RegistryHive.DynData
                    rootKey = Registry.DynData

                Case RegistryHive.LocalMachine
                    rootKey = Registry.LocalMachine

                Case RegistryHive.PerformanceData
                    rootKey = Registry.PerformanceData

                Case RegistryHive.Users
                    rootKey = Registry.Users

            End Select
            regKey = rootKey.OpenSubKey(SubKeyName)

            If Not regKey Is Nothing Then
                valtxt = CStr(regKey.GetValue(ValueName))
            End If

            RegReadRegistryWin = valtxt
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegReadRegistryWin")
            Catch
            End Try
            RegReadRegistryWin = ""
        End Try
    End Function
    ''' <summary>
    ''' Opens SubKeyName for writing, creating it and any missing parents when absent, then sets
    ''' ValueName. The registry type follows Value's .NET type, so a String is stored as REG_SZ. It
    ''' returns False after reporting any error, such as missing access rights.
    ''' </summary>
    Public Function RegWriteRegistryWin(ByVal ParentKeyHive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim ParentKey As RegistryKey = Registry.ClassesRoot
        Dim NewKey As RegistryKey
        Try
            Select Case ParentKeyHive
                Case RegistryHive.ClassesRoot
                    ParentKey = Registry.ClassesRoot
                Case RegistryHive.CurrentConfig
                    ParentKey = Registry.CurrentConfig
                Case RegistryHive.CurrentUser
                    ParentKey = Registry.CurrentUser
                Case RegistryHive.DynData
                    ParentKey = Registry.DynData
                Case RegistryHive.LocalMachine
                    ParentKey = Registry.LocalMachine
                Case RegistryHive.PerformanceData
                    ParentKey = Registry.PerformanceData
                Case RegistryHive.Users
                    ParentKey = Registry.Users
            End Select
            NewKey = ParentKey.OpenSubKey(SubKeyName, True)
            If NewKey Is Nothing Then
                NewKey = ParentKey.CreateSubKey(SubKeyName)
            End If

            NewKey.SetValue(ValueName, Value)

            RegWriteRegistryWin = True
        Catch ex As Exception
            Try
                ErrHandle(ex, "RegWriteRegistryWin")
            Catch
            End Try
            RegWriteRegistryWin = False
        End Try
    End Function


    ''' <summary>
    ''' Runs the ReIndexAll stored procedure on glbConn with the default 30-second command timeout,
    ''' then confirms with the message form. glbConn must be an open SqlConnection, because the
    ''' command it creates is stored in a SqlCommand variable.
    ''' </summary>
    Public Sub ToiUuCSDL()
        Dim cmd As New SqlCommand
        Try
            cmd = glbConn.CreateCommand
            cmd.CommandText = "ReIndexAll"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.ExecuteNonQuery()
            MsgBox("Đã thực hiện xong", MessageBoxButtons.OK)
        Catch ex As Exception
            ErrHandle(ex, "ToiUuCSDL")
        End Try
    End Sub

    ''' <summary>
    ''' Returns VELNONEXString of the first row with this Code, or "" when there is none. There is
    ''' no Try, so a Nothing data set from SQLOpenDataSet raises an exception in the caller, and a
    ''' DBNull in the column fails the conversion to String. GetSYSPARA_String_ByDN avoids the
    ''' DBNull failure by appending "".
    ''' </summary>
    Public Function GetSYSPARA_String(ByVal strCode As String) As String
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_String = ""
        Else
            GetSYSPARA_String = myDataSet.Tables(0).Rows(0)("VELNONEXString")
        End If
        myDataSet = Nothing
    End Function

    ''' <summary>
    ''' Acts as an upsert. When no row has this Code, a new row carrying it is added and
    ''' SQLUpdateDataset sends an INSERT; otherwise the change to the existing row is sent as an
    ''' UPDATE. Only Rows(0) changes if several rows share the Code.
    ''' </summary>
    Public Sub SetSYSPARA_String(ByVal strCode As String, ByVal stringValue As String)
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            myDataSet.Tables(0).Rows.Add()
            myDataSet.Tables(0).Rows(0)("Code") = strCode
        End If
        myDataSet.Tables(0).Rows(0)("VELNONEXString") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", myDataSet)
        myDataSet = Nothing
    End Sub

    ''' <summary>
    ''' Returns VELNONEXNumber of the first matching row, or 0 when there is none. A DBNull in the
    ''' column fails the conversion to Double.
    ''' </summary>
    Public Function GetSYSPARA_Number(ByVal strCode As String) As Double
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_Number = 0
        Else
            GetSYSPARA_Number = myDataSet.Tables(0).Rows(0)("VELNONEXNumber")
        End If
        myDataSet = Nothing
    End Function

    ''' <summary>
    ''' Performs the same upsert as SetSYSPARA_String, on the numeric column.
    ''' </summary>
    Public Sub SetSYSPARA_Number(ByVal strCode As String, ByVal stringValue As String)
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            myDataSet.Tables(0).Rows.Add()
            myDataSet.Tables(0).Rows(0)("Code") = strCode
        End If
        ' The string is converted to the VELNONEXNumber column type. Non-numeric text throws.
        myDataSet.Tables(0).Rows(0)("VELNONEXNumber") = stringValue
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", myDataSet)
        myDataSet = Nothing
    End Sub

    ''' <summary>
    ''' Matches rows for the current company in Key_MADN, or shared rows whose MA_DV is null. With
    ''' no ORDER BY, which one becomes Rows(0) when both exist depends on the server. Appending ""
    ''' turns DBNull into "".
    ''' </summary>
    Public Function GetSYSPARA_String_ByDN(ByVal strCode As String) As String
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' AND (MA_DV = '" & Replace(Key_MADN, "'", "''") & "' Or MA_DV is null)", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            GetSYSPARA_String_ByDN = ""
        Else
            GetSYSPARA_String_ByDN = myDataSet.Tables(0).Rows(0)("VELNONEXString") & ""
        End If
        myDataSet = Nothing
    End Function

    ''' <summary>
    ''' Performs the upsert within the same company-or-shared filter, then stamps the row with
    ''' Key_MADN, so a shared row found first becomes this company's row. The select handed to
    ''' SQLUpdateDataset only shapes the generated commands, so its lack of the company filter does
    ''' not change which rows are written.
    ''' </summary>
    Public Sub SetSYSPARA_String_ByDN(ByVal strCode As String, ByVal stringValue As String)
        'Bo sung doanh nghiệp
        Dim myDataSet As DataSet = SQLOpenDataSet("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' AND (MA_DV = '" & Replace(Key_MADN, "'", "''") & "' Or MA_DV is null)", "SYSPARA")
        If myDataSet.Tables(0).Rows.Count = 0 Then
            myDataSet.Tables(0).Rows.Add()
            myDataSet.Tables(0).Rows(0)("Code") = strCode
        End If
        myDataSet.Tables(0).Rows(0)("VELNONEXString") = stringValue
        myDataSet.Tables(0).Rows(0)("MA_DV") = Key_MADN
        SQLUpdateDataset("SELECT * FROM  SYSPARA WHERE Code='" & Replace(strCode, "'", "''") & "' ", "SYSPARA", myDataSet)
        myDataSet = Nothing
    End Sub
    ''' <summary>
    ''' Loads the DCONFIG_XACTHUC row for the tax code in Key_MADN into glbCHUOI_BAO_MAT,
    ''' glbMaxInvoiceTransaction, glbPRE_SYSTEMCODE and the system-code field. With no row, each
    ''' keeps its current value. There is no Try, so a Nothing data set throws to the caller. An
    ''' empty PRE_SYSTEMCODE keeps the current prefix, which is "LHD" by default.
    ''' </summary>
    Public Sub LoadHoaDonXacThucConfig()

        Dim ds As DataSet
        strSQL = "select * from DCONFIG_XACTHUC where MA_SO_THUE ='" & Replace(Key_MADN, "'", "''") & "'"
        ds = SQLOpenDataSet(strSQL, "TABLE")
        If ds.Tables(0).Rows.Count > 0 Then
            If (ds.Tables(0).Rows(0).Item("PRE_SYSTEMCODE") & "") <> "" Then
                glbPRE_SYSTEMCODE = (ds.Tables(0).Rows(0).Item("PRE_SYSTEMCODE") & "")
            End If


            glbCHUOI_BAO_MAT = (ds.Tables(0).Rows(0).Item("CHUOI_BAO_MAT") & "")
            glbMaxInvoiceTransaction = CLng(CheckNullNumber(ds.Tables(0).Rows(0).Item("MAX_INV")))
            glbPRE_SYSTEMCODE = CheckNullValueSetDefault(ds.Tables(0).Rows(0).Item("PRE_SYSTEMCODE"), glbPRE_SYSTEMCODE)
            ' SYSTEM_CODE overwrites the system code whenever a row exists; a null column gives
            ' "".
            EVTARO_SYSTEMCODE = CheckNullString(ds.Tables(0).Rows(0).Item("SYSTEM_CODE"))
        End If
    End Sub
    ''' <summary>
    ''' Fills the four mail globals from the SERVERMAIL row of the current company, or clears all
    ''' four when there is none. The password column holds Base64 text, which is decoded as ASCII.
    ''' </summary>
    Public Sub LoadMailServerConfig()
        Dim dtServerConfig As New DataTable
        Try
            strSQL = "select * from SERVERMAIL where MA_DV='" & Replace(Key_MADN, "'", "''") & "'"
            dtServerConfig = SQLOpenDataTable(strSQL, "TABLE")
            If dtServerConfig.Rows.Count > 0 Then
                glbHost_Mail = (dtServerConfig.Rows(0).Item("ServerMailIP") & "")
                glbServerMailName = (dtServerConfig.Rows(0).Item("ServerMailAddress") & "")
                glbServerMailPass = Me.ConvertBase64StringToString(dtServerConfig.Rows(0).Item("ServerMailPassword") & "")
                glbHost_Port = (dtServerConfig.Rows(0).Item("ServerMailPort") & "")
            Else
                glbHost_Mail = ""
                glbServerMailName = ""
                glbServerMailPass = ""
                glbHost_Port = ""
            End If
        Catch ex As Exception
            ErrHandle(ex, "LoadMailServerConfig")
        End Try
    End Sub
    ''' <summary>
    ''' Decodes Base64 and reads the bytes as ASCII, so "YWJj" gives "abc". Bytes above 127 become
    ''' "?". Text that is not valid Base64 shows the error form and returns "".
    ''' </summary>
    Public Function ConvertBase64StringToString(ByVal strInput As String) As String
        Dim reVal As String = String.Empty
        Try
            Dim bytesEncoded As Byte() = System.Convert.FromBase64String(strInput)
            reVal = System.Text.Encoding.ASCII.GetString(bytesEncoded)
        Catch ex As Exception
            ErrHandle(ex, "ConvertBase64StringToString")
        End Try
        Return reVal
    End Function
    ''' <summary>
    ''' Follows the same caching rule as SetFontTitleForm, with a longer list of always-converted
    ''' forms and the Font* converters. Both methods share ArrForm, so whichever runs first for a
    ''' form Name fixes that form's cached title for the other as well.
    ''' </summary>
    Public Sub SetTitleFont(ByVal frm As Form, Optional ByVal isTitleChange As Boolean = False)
        Try
            If Not glbIsFontUnicode_FormTitle Then
                If frm.Name = "frmVNACCS_ToKhaiInput" Or frm.Name = "frmHoiDeTiepTuc" Or frm.Name = "frmMsgBox" Or frm.Name = "frmShowMessage" Or frm.Name = "frmSendError" Or frm.Name = "frmErrHandle" Or frm.Name = "frmInBCTKPgToPg13" Or frm.Name = "frmKhaiBaoHuy" Then
                    frm.Text = FontUnicode2TCVN(frm.Text)
                Else
                    If Not ArrForm.Contains(frm.Name) Then
                        frm.Text = FontUnicode2TCVN(frm.Text)
                        ArrForm.Add(frm.Text, frm.Name)
                    Else
                        frm.Text = ArrForm.Item(frm.Name).ToString
                    End If
                End If
            End If
            If glbIsFontUnicode_FormTitle = True And glbIsFontUnicodeTCVN3_FormTitle = True Then
                frm.Text = FontUnicode2Unsigned(frm.Text)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same mapping as ConvertFontUnicode2Unsigned, but on error it returns Nothing
    ''' without the error form instead of "".
    ''' </summary>
    Public Function FontUnicode2Unsigned(ByVal Data As String) As String
        Dim I, J As Integer
        Try
            Dim strUnicode As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim strUnicode_Chuan_Hoa As String = "aaaaaaaaaaaaaaaaaeeeeeeeeeeeiiiiiooooooooooooooooouuuuuuuuuuuyyyyydAAAAAAAAAAAAAAAAAEEEEEEEEEEEIIIIIOOOOOOOOOOOOOOOOOUUUUUUUUUUUYYYYYDD"

            If Data = "" Then
                FontUnicode2Unsigned = ""
                Exit Function
            End If

            Dim aStr As New System.Text.StringBuilder(Data.Length)

            For I = 0 To Data.Length - 1
                J = strUnicode.IndexOf(Data(I))
                If J >= 0 Then
                    aStr.Append(strUnicode_Chuan_Hoa(J))
                Else
                    aStr.Append(Data(I))
                End If
            Next
            FontUnicode2Unsigned = aStr.ToString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as ConvertFontTCVN2Unicode. On error it returns Nothing rather than "".
    ''' </summary>
    Public Function FontTCVN2Unicode(ByVal Data As String) As String
        Dim I, J As Integer
        Try
            Dim strUnicode As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim strTCVN3 As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(&HAD) & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§"

            If Data = "" Then
                FontTCVN2Unicode = ""
                Exit Function
            End If

            Dim aStr As New System.Text.StringBuilder(Data.Length)

            For I = 0 To Data.Length - 1
                J = strTCVN3.IndexOf(Data(I))
                If J >= 0 Then
                    aStr.Append(strUnicode(J))
                Else
                    aStr.Append(Data(I))
                End If
            Next
            FontTCVN2Unicode = aStr.ToString
        Catch ex As Exception
            ' Any failure while showing the error form is ignored, so the caller still receives
            ' Nothing.
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch
            End Try
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same mapping as ConvertFontUnicode2TCVN and is the converter SetTitleFont calls. On
    ''' error it reports through the form and returns Nothing instead of "".
    ''' </summary>
    Public Function FontUnicode2TCVN(ByVal Data As String) As String
        Dim I, J As Integer
        Try
            Dim strUnicode As String = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ"
            Dim strTCVN3 As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(&HAD) & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§"

            If Data = "" Then
                FontUnicode2TCVN = ""
                Exit Function
            End If

            Dim aStr As New System.Text.StringBuilder(Data.Length)

            For I = 0 To Data.Length - 1
                J = strUnicode.IndexOf(Data(I))
                If J >= 0 Then
                    aStr.Append(strTCVN3(J))
                Else
                    aStr.Append(Data(I))
                End If
            Next
            FontUnicode2TCVN = aStr.ToString
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch
            End Try
            Return Nothing
        End Try
    End Function
End Class
