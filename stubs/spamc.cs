// Stand-in for the spam engine's client library (interop.spamc): rules and lists are the engine's own
// files in the rules path (stock rules *.cf, custom rules in rules.cf, global lists and prefs in
// whitelist.cf, a user's in users/<name>/user_prefs), and ProcessMessage scores a message with
// Debian's spamassassin command on those files (local tests only).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace interop.spamc
{
    public class SpamRule
    {
        public string name, desc, type, score, text, tflag;
    }

    public interface ISpamReport
    {
        double score { get; set; }
        double threshold { get; set; }
        string report { get; set; }
    }

    public class SpamReport : ISpamReport
    {
        public double score { get; set; }
        public double threshold { get; set; }
        public string report { get; set; }
    }

    public interface ISpamClient
    {
        void Init(string rulesPath, string logPath);
        Array getRules();
        Array getList(string name);
        void setList(Array list, string name);
        void clearList(string name);
        void addtoList(Array list, string name);
        void removefromList(Array list, string name);
        void set_userPref(string name, string value);
        void loadPrefs(string username);
        void savePrefs();
        void enableRule(string name);
        void disableRule(string name);
        void deleteRule(string type, string name);
        void setRule(SpamRule rule);
        void ProcessMessage(string message, string username, SpamReport report);
    }

    public interface SpamClient : ISpamClient { }

    public class SpamClientClass : SpamClient
    {
        static readonly string[] Lists = { "whitelist_from", "whitelist_to", "blacklist_from", "blacklist_to" };
        static readonly Dictionary<string, string> Keywords = new Dictionary<string, string>
            { { "header", "head" }, { "body", "body" }, { "uri", "uri" }, { "full", "full" }, { "rawbody", "rawbody" }, { "meta", "meta" } };

        string rules, log, prefsFile;
        // One line a setting, as written: a list line holds one address.
        List<KeyValuePair<string, string>> prefs = new List<KeyValuePair<string, string>>();

        string CustomFile => Path.Combine(rules, "rules.cf");
        string UserPrefs(string user) => Path.Combine(rules, "users", user, "user_prefs");

        public void Init(string rulesPath, string logPath)
        {
            if (!Directory.Exists(rulesPath)) throw new DirectoryNotFoundException("No rules at " + rulesPath);
            rules = rulesPath;
            log = logPath;
            Load(Path.Combine(rules, "whitelist.cf"));
        }

        /// <summary>A config line without its comment, split into words.</summary>
        static string[] Words(string line) =>
            Regex.Replace(line, @"(?<!\\)#.*", "").Trim().Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries).Select(w => w.Trim()).ToArray();

        static bool IsOff(string scores) => scores.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries).All(s => double.TryParse(s, out var v) && v == 0);

        public Array getRules()
        {
            var found = new Dictionary<string, SpamRule>();
            var scores = new Dictionary<string, string>();
            var flags = new Dictionary<string, string>();
            var descs = new Dictionary<string, string>();
            foreach (var file in Directory.GetFiles(rules, "*.cf").OrderBy(f => f, StringComparer.Ordinal))
            {
                bool custom = Path.GetFileName(file) == "rules.cf";
                foreach (var line in File.ReadAllLines(file))
                {
                    var w = Words(line);
                    if (w.Length < 2) continue;
                    string rest = w.Length > 2 ? w[2].Trim() : "";
                    // Sub-rules ("__" names) only feed meta rules: the engine never scores or reports them.
                    if (Keywords.TryGetValue(w[0], out var kind) && !w[1].StartsWith("__"))
                        found[w[1]] = new SpamRule { name = w[1], text = rest, type = kind + (rest.StartsWith("eval:") ? "_evals" : "_tests"), tflag = custom ? "set" : "" };
                    else if (w[0] == "score") scores[w[1]] = rest;
                    else if (w[0] == "describe") descs[w[1]] = rest;
                    else if (w[0] == "tflags") flags[w[1]] = rest;
                }
            }
            foreach (var rule in found.Values)
            {
                rule.desc = descs.TryGetValue(rule.name, out var d) ? d : "";
                // The engine gives an unscored rule 1; a rule scored 0 is off.
                string score = scores.TryGetValue(rule.name, out var s) ? s : "1";
                rule.score = score.Split(' ', '\t')[0];
                var tflag = new List<string>();
                if (flags.TryGetValue(rule.name, out var f)) tflag.Add(f);
                if (scores.ContainsKey(rule.name) && IsOff(score)) tflag.Add("disabled");
                if (rule.tflag != "") tflag.Add(rule.tflag);
                rule.tflag = string.Join(" ", tflag);
            }
            return found.Values.ToArray();
        }

        List<string> CustomLines() => File.Exists(CustomFile) ? File.ReadAllLines(CustomFile).ToList() : new List<string>();

        static bool IsDisableLine(string line, string name)
        {
            var w = Words(line);
            return w.Length == 3 && w[0] == "score" && w[1] == name && IsOff(w[2]);
        }

        static bool IsAbout(string line, string name)
        {
            var w = Words(line);
            return w.Length >= 2 && w[1] == name && (Keywords.ContainsKey(w[0]) || w[0] == "score" || w[0] == "describe" || w[0] == "tflags");
        }

        void SaveCustom(List<string> lines) => File.WriteAllLines(CustomFile, lines);

        /// <summary>The engine runs no rule scored 0: disabling adds that score after the rule's own.</summary>
        public void disableRule(string name)
        {
            var lines = CustomLines();
            if (!lines.Any(l => IsDisableLine(l, name))) lines.Add("score " + name + " 0");
            SaveCustom(lines);
        }

        public void enableRule(string name)
        {
            var lines = CustomLines();
            lines.RemoveAll(l => IsDisableLine(l, name));
            SaveCustom(lines);
        }

        public void deleteRule(string type, string name)
        {
            var lines = CustomLines();
            lines.RemoveAll(l => IsAbout(l, name));
            SaveCustom(lines);
        }

        /// <summary>Writes the rule into rules.cf in place of its earlier lines, keeping it off if it was.</summary>
        public void setRule(SpamRule rule)
        {
            var lines = CustomLines();
            bool off = lines.Any(l => IsDisableLine(l, rule.name));
            lines.RemoveAll(l => IsAbout(l, rule.name));
            string kind = Keywords.First(k => rule.type.StartsWith(k.Value)).Key;
            lines.Add(kind + " " + rule.name + " " + rule.text);
            if (!string.IsNullOrEmpty(rule.desc)) lines.Add("describe " + rule.name + " " + rule.desc);
            lines.Add("score " + rule.name + " " + rule.score);
            if (off) lines.Add("score " + rule.name + " 0");
            SaveCustom(lines);
        }

        void Load(string file)
        {
            prefsFile = file;
            prefs.Clear();
            if (!File.Exists(file)) return;
            foreach (var line in File.ReadAllLines(file))
            {
                var w = Words(line);
                if (w.Length == 0) continue;
                string value = w.Length > 1 ? string.Join(" ", w.Skip(1)) : "";
                if (Lists.Contains(w[0]))
                    foreach (var address in value.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries)) prefs.Add(new KeyValuePair<string, string>(w[0], address));
                else prefs.Add(new KeyValuePair<string, string>(w[0], value));
            }
        }

        public void loadPrefs(string username) => Load(UserPrefs(username));

        public void savePrefs()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(prefsFile));
            File.WriteAllLines(prefsFile, prefs.Select(p => p.Key + " " + p.Value));
        }

        public Array getList(string name) => prefs.Where(p => p.Key == name).Select(p => p.Value).ToArray();

        public void clearList(string name) => prefs.RemoveAll(p => p.Key == name);

        public void setList(Array list, string name)
        {
            clearList(name);
            addtoList(list, name);
        }

        public void addtoList(Array list, string name)
        {
            foreach (var address in list.Cast<object>().Select(Convert.ToString))
                if (!prefs.Any(p => p.Key == name && p.Value == address)) prefs.Add(new KeyValuePair<string, string>(name, address));
        }

        public void removefromList(Array list, string name)
        {
            var gone = list.Cast<object>().Select(Convert.ToString).ToList();
            prefs.RemoveAll(p => p.Key == name && gone.Contains(p.Value));
        }

        public void set_userPref(string name, string value)
        {
            if (name == "threshold") name = "required_score";
            prefs.RemoveAll(p => p.Key == name);
            prefs.Add(new KeyValuePair<string, string>(name, value));
        }

        /// <summary>
        /// Scores the message with the engine on the rules path and the user's prefs. The engine's
        /// test mode writes the message (headers marked, body as given) and then its report.
        /// </summary>
        public void ProcessMessage(string message, string username, SpamReport report)
        {
            var info = new ProcessStartInfo("spamassassin",
                "-L -x -t --cf=\"report_safe 0\" -C \"" + rules + "\" -p \"" + UserPrefs(username) + "\"")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true };
            string output, errors;
            using (var engine = Process.Start(info))
            {
                var stderr = engine.StandardError.ReadToEndAsync();
                engine.StandardInput.Write(message);
                engine.StandardInput.Close();
                output = engine.StandardOutput.ReadToEnd();
                engine.WaitForExit();
                errors = stderr.Result;
            }
            if (!string.IsNullOrEmpty(log) && errors != "") File.AppendAllText(log, errors);
            var status = Regex.Match(output, @"^X-Spam-Status: .*?score=(-?[\d.]+)\s+required=(-?[\d.]+)", RegexOptions.Multiline | RegexOptions.Singleline);
            if (!status.Success) throw new InvalidOperationException("The engine gave no score: " + errors);
            report.score = double.Parse(status.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture);
            report.threshold = double.Parse(status.Groups[2].Value, System.Globalization.CultureInfo.InvariantCulture);
            report.report = Regex.Replace(output.Substring(HeaderEnd(output) + Body(message).Length), @"\r?\n", "\r\n");
        }

        static int HeaderEnd(string text)
        {
            var blank = Regex.Match(text, @"\r?\n\r?\n");
            return blank.Success ? blank.Index + blank.Length : text.Length;
        }

        static string Body(string message) => message.Substring(HeaderEnd(message));
    }
}
