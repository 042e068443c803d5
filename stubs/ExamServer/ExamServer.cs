// Stand-in for the exam web API server ([WebAPI] MainURL of DortaVel.ini), on 127.0.0.1.
// It answers every route the exam client calls from a data folder and keeps every upload in a
// store folder:
//   data/server.json   login-open flag, supervisor card and password, update flag
//   data/roster.json   examinees by login ID, with their exam window and any result an operator set
//   data/exams/<DIRADD>/EXAM/, ANS/   packed as 7z on request; paper.pdf; TBList.txt;
//                      CSFSEL.json, CSFAP.json, the paper's course and fill-in questions
//   data/images/       the course images, packed as 7z on request
//   data/update/, data/DortaVel.ini    a client update and newer settings, when present
//   CodeJudge?ExamPlaceNo=&PaperNo=&PersonalID=&ExamDate=&TBLList=   the online code judge's page
//   store/SCRCenter/<ExamNo>/...       answer archives and DAT files, served back on a restore
//   store/<Route>/...                  every other upload; store/status.log, the status reports;
//   store/logins.log                   each successful login, so that a second one is refused (-4)
//   store/updated.log                  the machines that reported their update, offered it no more
// Pull routes (a filter with SourcePath) fetch that URL from the client's file service.
// Start: mono ExamServer.exe [--port 8080] [--data <folder>, default: data beside it] [--store <folder>, default: examstore in the temp folder]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;
using DortaVelCommon;
using DortaVelCommon.Filter;
using DortaVelCommon.Model;

public class ExamServer
{
    public class RosterEntry
    {
        public string LoginID { get; set; }
        /// <summary>A login result an operator set on the server: -1 refused, -5 moved to another PC, -6 login system error.</summary>
        public int ResultSetByOperator { get; set; }
        public Examinee Examinee { get; set; }
    }

    public class Settings
    {
        public bool LoginAvailable { get; set; } = true;
        public string ExamWorkerCard { get; set; } = "";
        public string ExamWorkerPWD { get; set; } = "";
        public bool HaveUpdateFile { get; set; }
    }

    public string Data, Store;
    public int Port;
    public Settings Server = new Settings();
    readonly HttpListener listener = new HttpListener();
    readonly JavaScriptSerializer json = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };

    public ExamServer(int port, string data, string store)
    {
        Port = port;
        Data = Path.GetFullPath(data);
        Store = Path.GetFullPath(store);
        string settings = Path.Combine(Data, "server.json");
        if (File.Exists(settings))
            Server = json.Deserialize<Settings>(File.ReadAllText(settings));
    }

    public static void Main(string[] args)
    {
        int port = 8080;
        string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), store = Path.Combine(Path.GetTempPath(), "examstore");
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            if (args[i] == "--port") port = int.Parse(args[i + 1]);
            if (args[i] == "--data") data = args[i + 1];
            if (args[i] == "--store") store = args[i + 1];
        }
        var server = new ExamServer(port, data, store);
        server.Start();
        Console.WriteLine("Exam server on http://127.0.0.1:" + port + "/, data " + server.Data + ", store " + server.Store);
        Thread.Sleep(Timeout.Infinite);
    }

    public void Start()
    {
        Directory.CreateDirectory(Store);
        listener.Prefixes.Add("http://127.0.0.1:" + Port + "/");
        listener.Start();
        new Thread(() =>
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); } catch (Exception) { return; }
                Handle(context);
            }
        }) { IsBackground = true }.Start();
    }

    public void Stop() => listener.Close();

    void Handle(HttpListenerContext context)
    {
        byte[] answer;
        try
        {
            string route = context.Request.Url.AbsolutePath.TrimEnd('/');
            route = route.Substring(route.LastIndexOf('/') + 1);
            byte[] body;
            using (var ms = new MemoryStream())
            {
                context.Request.InputStream.CopyTo(ms);
                body = ms.ToArray();
            }
            answer = Answer(route, context.Request.QueryString, body);
            context.Response.StatusCode = 200;
        }
        catch (Exception e)
        {
            answer = Encoding.UTF8.GetBytes(e.Message);
            context.Response.StatusCode = e is FileNotFoundException ? 404 : 500;
        }
        context.Response.OutputStream.Write(answer, 0, answer.Length);
        context.Response.Close();
    }

    byte[] Json(object o) => Encoding.UTF8.GetBytes(json.Serialize(o));
    T Body<T>(byte[] body) => json.Deserialize<T>(Encoding.UTF8.GetString(body));
    string DataFile(string name) => Path.Combine(Data, name);
    static string Part(string name) => string.Join("_", (name ?? "").Split(Path.GetInvalidFileNameChars()));
    /// <summary>A DIRADD or file path sent by the client, with its backslashes, as a path below root.</summary>
    static string Below(string root, string relative) => Path.Combine(new[] { root }.Concat((relative ?? "").Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries).Where(p => p != "..")).ToArray());
    static byte[] FileOrEmpty(string file) => File.Exists(file) ? File.ReadAllBytes(file) : new byte[0];

    /// <summary>A folder packed as a 7z archive; empty when the folder is missing.</summary>
    static byte[] Packed(string folder)
    {
        if (!Directory.Exists(folder)) return new byte[0];
        string archive = Path.GetTempFileName();
        try
        {
            if (Common.DoCompressDir(folder, archive, "", "", 3, true) != 1) throw new Exception("cannot pack " + folder);
            return File.ReadAllBytes(archive);
        }
        finally { File.Delete(archive); }
    }

    List<T> Records<T>(string name) => File.Exists(DataFile(name)) ? json.Deserialize<List<T>>(File.ReadAllText(DataFile(name))) : new List<T>();

    string ScrFolder(UploadANSFilter f) => Path.Combine(Store, "SCRCenter", Part(f.ExamNo), Part(f.ExamPaperNo), Part(f.ID));

    /// <summary>Where an upload is kept: answer archives and DAT files where a restore finds them, the rest by route.</summary>
    string UploadPath(string route, UploadANSFilter f)
    {
        string name = Part(f.FileName);
        if (route == "uploadansfile") return Path.Combine(ScrFolder(f), name);
        if (route == "uploaddatfile") return Path.Combine(Store, "SCRCenter", Part(f.ExamNo), name);
        return Path.Combine(Store, route, name);
    }

    static void Save(string file, byte[] content)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        File.WriteAllBytes(file, content);
    }

    /// <summary>Fetches the file a pull route names from the client's file service.</summary>
    static byte[] Pull(string sourcePath)
    {
        using (var client = new WebClient())
            return client.DownloadData(sourcePath);
    }

    byte[] Answer(string route, System.Collections.Specialized.NameValueCollection q, byte[] body)
    {
        string key = route.ToLowerInvariant();
        if (key.EndsWith("async"))
        {
            // Push: the body is the file, the query string the filter.
            string baseRoute = key.Substring(0, key.Length - 5);
            var f = new UploadANSFilter { PID = q["PID"], ID = q["ID"], ExamNo = q["ExamNo"], ExamPaperNo = q["ExamPaperNo"], DIRADD = q["DIRADD"], FileName = q["FileName"] };
            Save(UploadPath(baseRoute, f), body);
            return new byte[0];
        }
        switch (key)
        {
            case "loginavailable": return Json(Server.LoginAvailable);
            case "getexamworkerpwd": return Json(Server.ExamWorkerPWD);
            case "clientlogin": return Json(Login(Body<LoginFilter>(body)));
            case "reportclientstatus":
                var s = Body<ClientStatusFilter>(body);
                Directory.CreateDirectory(Store);
                File.AppendAllText(Path.Combine(Store, "status.log"), s.ID + "\t" + s.EXAMNO + "\t" + s.PCName + "\t" + s.ClientStatus + "\t" + s.SPENDTIME + Environment.NewLine);
                return new byte[0];
            case "getexamzipfile": return Packed(Path.Combine(Below(Path.Combine(Data, "exams"), q["DIRADD"]), "EXAM"));
            case "getanszipfile": return Packed(Path.Combine(Below(Path.Combine(Data, "exams"), q["DIRADD"]), "ANS"));
            case "getexampdffile": return FileOrEmpty(Path.Combine(Below(Path.Combine(Data, "exams"), q["DIRADD"]), "paper.pdf"));
            case "getexamskilltblist": return Json(File.Exists(Path.Combine(Below(Path.Combine(Data, "exams"), q["DIRADD"]), "TBList.txt")) ? File.ReadAllText(Path.Combine(Below(Path.Combine(Data, "exams"), q["DIRADD"]), "TBList.txt")).Trim() : "");
            case "getimagezipfile": return Packed(DataFile("images"));
            case "getimagebyfilename": return FileOrEmpty(Below(DataFile("images"), q["DIRFile"]));
            case "getemptyansdb":
                string db = Path.GetTempFileName();
                try
                {
                    File.Delete(db);
                    JetOleDb.JetConnection.CreateAnswerDatabase(db);
                    return File.ReadAllBytes(db);
                }
                finally { File.Delete(db); }
            case "getscrdatfile": return FileOrEmpty(Below(Path.Combine(Store, "SCRCenter"), q["DIRADD"]));
            case "getscrzipfile":
                string folder = Below(Path.Combine(Store, "SCRCenter"), q["DIRADD"]);
                return FileOrEmpty(LastAnswerArchive(folder));
            case "islastscrexisted":
                var u = Body<UploadANSFilter>(body);
                return Json(LastAnswerArchive(ScrFolder(u)) != null);
            case "havenewsetting": return FileOrEmpty(DataFile("DortaVel.ini"));
            case "getcsfsel": return Json(Records<CSFSEL>(Path.Combine(Below(Path.Combine(Data, "exams"), Body<ExamDataFilter>(body).DIRADD), "CSFSEL.json")));
            case "getcsfap": return Json(Records<CSFAP>(Path.Combine(Below(Path.Combine(Data, "exams"), Body<ExamDataFilter>(body).DIRADD), "CSFAP.json")));
            case "getscrselans":
                var fs = Body<ExamDataFilter>(body);
                return Json(Records<SELANS>(Path.Combine(Store, "uploadscrselans.json")).Where(a => a.ID == fs.ID && a.EXAMNO == fs.ExamNo).ToList());
            case "getscrapans":
                var fa = Body<ExamDataFilter>(body);
                return Json(Records<APANS>(Path.Combine(Store, "uploadscrapans.json")).Where(a => a.ID == fa.ID && a.EXAMNO == fa.ExamNo).ToList());
            case "uploadscrselans":
                Keep(Body<ExamDataFilter>(body).uploadSELANS, "uploadscrselans.json");
                return new byte[0];
            case "uploadscrapans":
                Keep(Body<ExamDataFilter>(body).uploadAPANS, "uploadscrapans.json");
                return new byte[0];
            case "uploadscrscore":
                Keep(Body<ExamDataFilter>(body).uploadSCORE, "uploadscrscore.json");
                return new byte[0];
            case "uploadchecklog":
                var c = Body<ClientCheckFilter>(body);
                Save(Path.Combine(Store, key, Part(c.PCName) + "_" + Part(c.IPAddress) + ".log"), Pull(c.SourcePath));
                return new byte[0];
            case "uploadansfile":
            case "uploaddatfile":
            case "uploadoaans":
            case "uploadscorereport":
                var p = Body<UploadANSFilter>(body);
                Save(UploadPath(key, p), Pull(p.SourcePath));
                return new byte[0];
            case "codejudge":
                // The online code judge's page for one examinee and paper.
                return Encoding.UTF8.GetBytes("<html><body><h1>Code judge</h1><p>Exam place " + q["ExamPlaceNo"] + ", paper " + q["PaperNo"]
                    + ", examinee " + q["PersonalID"] + ", date " + q["ExamDate"] + "</p><p>Tables: " + q["TBLList"] + "</p></body></html>");
            case "haveupdatefile":
                // A client (<machine>_<last part of its IP>) whose machine reported its update is offered it no more.
                string updated = Path.Combine(Store, "updated.log");
                return Json(Server.HaveUpdateFile && Directory.Exists(DataFile("update")) && !(File.Exists(updated) && File.ReadLines(updated).Any(m => (q["ClientName"] ?? "").StartsWith(m + "_"))));
            case "getupdatezipfile": return Packed(DataFile("update"));
            case "filesupdated":
                Directory.CreateDirectory(Store);
                File.AppendAllText(Path.Combine(Store, "updated.log"), Body<clsMessage>(body).Message + Environment.NewLine);
                return new byte[0];
        }
        throw new FileNotFoundException("no route " + route);
    }

    /// <summary>The newest answer archive (&lt;ID&gt;.7z or &lt;ID&gt;_HHmm.7z) in an examinee's SCRCenter folder, or null.</summary>
    static string LastAnswerArchive(string folder)
    {
        if (!Directory.Exists(folder)) return null;
        string id = Path.GetFileName(folder);
        return Directory.GetFiles(folder, id + "*.7z").Where(f => Path.GetFileName(f) == id + ".7z" || Path.GetFileName(f).StartsWith(id + "_"))
            .OrderBy(File.GetLastWriteTimeUtc).LastOrDefault();
    }

    /// <summary>Adds uploaded records to a JSON list in the store.</summary>
    void Keep<T>(List<T> records, string name)
    {
        var all = Records<T>(Path.Combine(Store, name));
        all.AddRange(records ?? new List<T>());
        File.WriteAllText(Path.Combine(Store, name), json.Serialize(all));
    }

    /// <summary>
    /// The login result for an ID: -2 when it is not in the roster, -1 when an operator refused it,
    /// -3 outside its EXAMDATE BGNTIME-ENDTIME, -5 or -6 as an operator set, -4 when it has already
    /// logged in; the supervisor's card and password let -4, -5 and -6 through. Each successful
    /// login is recorded in the store.
    /// </summary>
    ServerTransactionAnswer Login(LoginFilter f)
    {
        var entry = Records<RosterEntry>("roster.json").FirstOrDefault(r => string.Equals(r.LoginID, f.sLoginID, StringComparison.OrdinalIgnoreCase));
        if (entry == null) return new ServerTransactionAnswer { ResultCode = (int)Constant.LoginResult.NotExist };
        var e = entry.Examinee;
        string logins = Path.Combine(Store, "logins.log"), now = DateTime.Now.ToString("yyyyMMdd HHmm");
        int code = entry.ResultSetByOperator;
        if (code != (int)Constant.LoginResult.Failure && (string.CompareOrdinal(now, e.EXAMDATE + " " + e.BGNTIME) < 0 || string.CompareOrdinal(now, e.EXAMDATE + " " + e.ENDTIME) > 0))
            code = (int)Constant.LoginResult.ErrorExamTime;
        else if (code == 0 && File.Exists(logins) && File.ReadLines(logins).Any(l => l.Split('\t')[0] == entry.LoginID))
            code = (int)Constant.LoginResult.LoginTwice;
        if (code <= -4 && f.sCardID == Server.ExamWorkerCard && f.sCardPass == Server.ExamWorkerPWD && (f.sCardPass ?? "") != "")
            code = 0;
        if (code == 0)
            File.AppendAllText(logins, entry.LoginID + "\t" + now + Environment.NewLine);
        if (e != null)
            e.CARDID = Server.ExamWorkerCard;
        return new ServerTransactionAnswer { ResultCode = code, Examinee = e };
    }

    public class ServerTransactionAnswer
    {
        public int ResultCode { get; set; }
        public Examinee Examinee { get; set; }
    }
}
