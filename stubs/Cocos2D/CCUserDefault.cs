// Stand-in for Cocos2D-XNA's CCUserDefault: key/value settings kept in UserDefault.txt in the folder the program runs in.
using System.Collections.Generic;
using System.IO;

namespace Cocos2D
{
    public class CCUserDefault
    {
        private const string FileName = "UserDefault.txt";
        private static CCUserDefault shared;
        private readonly Dictionary<string, string> values = new Dictionary<string, string>();
        private readonly string path;

        /// <summary>Reads the file, one "key=value" a line, if there is one.</summary>
        private CCUserDefault()
        {
            path = Path.Combine(Directory.GetCurrentDirectory(), FileName);
            if (File.Exists(path))
            {
                foreach (string line in File.ReadAllLines(path))
                {
                    int split = line.IndexOf('=');
                    if (split > 0)
                    {
                        // Only the first '=' splits a line, so a value keeps any later '=' signs.
                        // A line with no '=' or with nothing before it is dropped.
                        values[line.Substring(0, split)] = line.Substring(split + 1);
                    }
                }
            }
        }

        public static CCUserDefault SharedUserDefault
        {
            get
            {
                if (shared == null)
                {
                    shared = new CCUserDefault();
                }
                return shared;
            }
        }

        public bool GetBoolForKey(string key, bool defaultValue)
        {
            string value;
            bool result;
            return values.TryGetValue(key, out value) && bool.TryParse(value, out result) ? result : defaultValue;
        }

        public void SetBoolForKey(string key, bool value)
        {
            values[key] = value.ToString();
        }

        public int GetIntegerForKey(string key, int defaultValue)
        {
            string value;
            int result;
            return values.TryGetValue(key, out value) && int.TryParse(value, out result) ? result : defaultValue;
        }

        public void SetIntegerForKey(string key, int value)
        {
            values[key] = value.ToString();
        }

        public void Flush()
        {
            List<string> lines = new List<string>();
            foreach (KeyValuePair<string, string> pair in values)
            {
                lines.Add(pair.Key + "=" + pair.Value);
            }
            // Flush rewrites the whole file from memory, one "key=value" a line. Until then, Set
            // calls change only the dictionary.
            File.WriteAllLines(path, lines);
        }
    }
}
