// Stand-in for Score.exe, the skill scorer. Run once per question, in the exam client's folder:
//   Score.exe <DirNo> <answer folder> <standard answer folder> <question> <full score> <ID> <ExamNo>
// The question's folders are the subfolders whose names end in its two-digit number. Each file of
// the standard answer counts equally; an answer file of the same name (and relative path) with
// the same text, ignoring surrounding white space, earns its share of the full score. It appends
// the result to T3OASCORE.LOG and records it as an OAANS row (ID, ExamNo, ExamID, Score) of
// TEMP\ANS.MDB through the Jet stand-in, replacing an earlier row of that question.
using System;
using System.Data.Common;
using System.IO;
using System.Linq;
using JetOleDb;

static class Score
{
    static int Main(string[] args)
    {
        if (args.Length != 7) { Console.WriteLine("usage: Score.exe DirNo answers standard question full ID ExamNo"); return 1; }
        string dirNo = args[0], answers = args[1], standard = args[2], id = args[5], examNo = args[6];
        int question = int.Parse(args[3]);
        double full = double.Parse(args[4]);

        string suffix = question.ToString("00");
        string std = Directory.Exists(standard) ? Directory.GetDirectories(standard, "*" + suffix).FirstOrDefault() : null;
        string ans = Directory.Exists(answers) ? Directory.GetDirectories(answers, "*" + suffix).FirstOrDefault() : null;
        double score = 0;
        if (std != null && ans != null)
        {
            string[] keys = Directory.GetFiles(std, "*", SearchOption.AllDirectories);
            int right = keys.Count(k =>
            {
                string mine = Path.Combine(ans, k.Substring(std.Length + 1));
                return File.Exists(mine) && File.ReadAllText(mine).Trim() == File.ReadAllText(k).Trim();
            });
            score = keys.Length == 0 ? 0 : Math.Round(full * right / keys.Length, 2);
        }

        File.AppendAllText("T3OASCORE.LOG", string.Format("[{0}] {1} {2} 第{3}題 {4}/{5}{6}", dirNo, id, examNo, question, score, full, Environment.NewLine));

        using (DbConnection db = new JetConnection())
        {
            db.ConnectionString = "Provider=Microsoft.Jet.Oledb.4.0;Data Source=" + Path.Combine("TEMP", "ANS.MDB");
            db.Open();
            Execute(db, "delete from OAANS where ID=@id and ExamNo=@no and ExamID=@q", id, examNo, question.ToString(), null);
            Execute(db, "insert into OAANS (ID, ExamNo, ExamID, Score) values (@id, @no, @q, @s)", id, examNo, question.ToString(), score.ToString());
        }
        return 0;
    }

    static void Execute(DbConnection db, string sql, string id, string examNo, string question, string score)
    {
        using (DbCommand cmd = db.CreateCommand())
        {
            cmd.CommandText = sql;
            foreach (var (name, value) in new[] { ("@id", id), ("@no", examNo), ("@q", question), ("@s", score) })
            {
                if (value == null) continue;
                DbParameter p = cmd.CreateParameter();
                p.ParameterName = name;
                p.Value = value;
                cmd.Parameters.Add(p);
            }
            cmd.ExecuteNonQuery();
        }
    }
}
