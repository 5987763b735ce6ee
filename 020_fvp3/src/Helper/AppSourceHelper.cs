/*
 * Reads the deployment source and affiliate values from a JSON file under lib beside the running
 * process, returning "na" for each one that is blank or unreadable.
 */
using System;
using Newtonsoft.Json.Linq;
using System.IO;
using fvp3.Util;

namespace fvp3.Helper {
  class AppSourceHelper {
    //main code for getting deployment source
    //all deployment sources are set in fa.dat
    public static Tuple<string, string> GetAppSourceAndAffiliate() {
      string source = "na";
      string affiliate = "na";
      try {
        JObject jObj = JObject.Parse(System.IO.File.ReadAllText(FileUtils.GetCurrentProcessDirectoryWithTrailingBackslash() + "lib\\fa.dat"));
        string c = jObj["sid"].ToString();
        string a = jObj["aid"].ToString();

        // Both keys are read before either is kept, so one absent key makes ToString throw on null
        // and leaves both values at "na".
        if (!String.IsNullOrWhiteSpace(c)) source = c;
        if (!String.IsNullOrWhiteSpace(a)) affiliate = a;
      } catch (Exception) {

      }
      return new Tuple<string, string>(source, affiliate);
    }
  }
}
