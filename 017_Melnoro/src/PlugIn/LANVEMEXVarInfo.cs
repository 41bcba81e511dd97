/*
 * Holds a variable's metadata (kind, direction, name and display attributes as strings) and
 * converts it to and from type and state words, ModelCenter IVariable objects and display text.
 * The two-argument constructor, parseType, typeString and fromIVariable all route type words
 * through parseType, and bad input surfaces as a LANVEMEXException. The static formValidName
 * helpers clean arbitrary text into names that isValidName accepts, with the Hashtable overload
 * keeping cleaned names unique across calls. ReleaseTypeAttribute derives a release type and name
 * from a repository URL and builds a LANVEMEXVersion. Once setHost has been called,
 * LANVEMEXVersion checks a ".noBeta" file to decide whether to hide the release label.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using Melnoro.PlugIn;
using Melnoro.Util;
using ModelCenter;
using Melnoro.PlugIn.Hosts;

/// <summary> This class is used to store variable meta data.  It is used by many different classes. </summary>
namespace Melnoro.PlugIn {
  [Serializable] public class LANVEMEXVarInfo {
    public LANVEMEXType type;
    public LANVEMEXState state;
    public bool isBinary = false;
    public string name = "",           // variable name (full path)
                  description = "",    // variable description
                  units = "",          // variable units
                  lowerBound = "",     // global variable lower bounds
                  upperBound = "",     // global variable upper bounds
                  enumValues = "",     // array of enumerated values
                  enumAliases = "",    // array of enumerated aliases
                  format = "",         // the format string (ie "3.2")
                  userData = "",       // user data
                  defaultValue = "",   // the default value of this variable
                  iconKey = "",
                  fileExtension = "";  // if the variable type is FILE, the extension associated

    /// <summary>
    /// Scalars keep the default of 1; only fromIVariable sets it, and only for array types, from
    /// the source's own dimension count.
    /// </summary>
    public int numDimensions = 1;  // dimensionality. -1=dyn,0=scalar, 1-n=array that fixed dimension`

    /// <summary> Default constructor
    public LANVEMEXVarInfo() {
    }
    /// <summary> Used to parse the name of the variable, which carries with it a type specification.
    ///           See the ParseVarType function for details. If the name is invalid, throws a LANVEMEXException.
    /// <param name="name"> the full name of the variable: &lt;type&gt;&lt; &gt;&lt;fullname&gt; </param>
    public LANVEMEXVarInfo(string name, LANVEMEXState state) {
      // handle state
      this.state = state;      

      // Groups carry no type word, so the whole argument is validated as the name and type is left
      // at its default.
      if (state == LANVEMEXState.GROUP) {
        if (!isValidName(name)) {
          String tmp = "Bad group name.\nName: \"" + name + "\"";
          throw new LANVEMEXException("Could not instantiate group", tmp);
        }
        this.name = name;
      }
      else {
        // Eg. "string varName"  
        string[] tmp = name.Split(new char[0]);
        // A single token is the bare name and the type defaults to DOUBLE, e.g. "alpha" becomes a
        // double named "alpha".
        if (tmp.Length == 1) { // LANVEMEXType Spec missing, so take default, and that tmp[0] is the varName
          this.name = tmp[0];
          type = LANVEMEXType.DOUBLE;
        } 
        else if (tmp.Length == 2) {
          this.name = tmp[1];
          // parseType throws a LANVEMEXException for an unknown word such as "float", so the type
          // word is checked before the name.
          type = parseType(tmp[0]);
        }
        else {
          String tmp2 = "Bad variable syntax.\n" +
                        "Variable: \"" + name + "\"\n" +
                        "Expected syntax: <name> or <type> <name>";
          throw new LANVEMEXException("Could not instantiate variable", tmp2);
        }

        // The name is checked after splitting, so "int 2x" fails here even though "int" parsed,
        // and the message reports the whole original argument.
        if (!isValidName(this.name)) {
          String tmp2 = "Bad variable name.\nName: \"" + name + "\"";
          throw new LANVEMEXException("Could not instantiate variable", tmp2);
        }
      }
    }
    /// <summary> Chops off the path before the last '.' if any </summary>
    public string varName {
      get {
        // Only the text after the last dot is returned, e.g. "Model.geom.length" gives "length"; a
        // name without dots comes back whole.
        string[] tokens = this.name.Split(new char[] { '.' });
        if (tokens.Length == 0){
          return "";
        }
        return tokens[tokens.Length - 1];
      }
    }

    /// <summary> Clones this LANVEMEXVarInfo object. Handles all base types </summary>  
    public LANVEMEXVarInfo clone() {
      // Copies every field into a new instance; all fields are strings, enums, a bool or an int,
      // so the copy shares no mutable state with this one.
      return new LANVEMEXVarInfo() { 
              name = this.name,
              type = this.type,
              state = this.state,
              numDimensions = this.numDimensions,
              description = this.description,
              units = this.units,
              lowerBound = this.lowerBound,
              upperBound = this.upperBound,
              enumValues = this.enumValues,
              enumAliases = this.enumAliases,
              format = this.format,
              userData = this.userData,
              defaultValue = this.defaultValue,
              fileExtension = this.fileExtension,
              isBinary = this.isBinary,
              iconKey = this.iconKey,
      };
    }

    // hashtable
        public override bool Equals(object obj) {
          // Identity is the name alone, so two entries with the same name but different type or
          // state count as equal and collide as Hashtable keys.
          LANVEMEXVarInfo varInfo = obj as LANVEMEXVarInfo;
          return varInfo != null && name == varInfo.name;
        }
        public override int GetHashCode() {
          return name.GetHashCode();
        }

    /// <summary> Checks if a string is a valid identifier (variable) name.  A valid name starts with a character 
    ///           and continues with alphabetic or numeric characters / underscores / periods. </summary>
    public static bool isValidName(string str) {
      // Null and empty are rejected up front; every other string is scanned one character at a
      // time and fails on the first bad character.
      if (str == null || str == "") { return false; } 

      // handle the first char
      for (int i = 0; i < str.Length; i++) {
        char c = str[i];
        if (i == 0) {
          // An underscore is also allowed first, so "_x.y1" is valid while "1abc" and "a-b" are
          // not.
          if (!Char.IsLetter(c) && c != '_') {   // First char must be a letter
            return false;
          }
        }
        else if (!Char.IsLetterOrDigit(c) && c != '_' && c != '.') {     // Other chars may be alphanumeric, underscore, or dot
          return false;
        }
      }
      return true;
    }

    /// <summary> Forms a valid variable name from any string - used by tool classes </sumary>
    public static string formValidName(string str){
      if (str == null) { return null; } 

      // Each character that isValidName would reject is replaced by one underscore, so the length
      // is kept, e.g. "3d-plot" becomes "_d_plot"; an empty input returns "".
      string newStr = "";
      for (int i = 0; i < str.Length; i++) {
        char c = str[i];
        bool valid = true;

        if (i == 0) {
          if (!Char.IsLetter(c) && c != '_') {   // First char must be a letter
            valid = false;
          }
        }
        else if (!Char.IsLetterOrDigit(c) && c != '_' && c != '.') {     // Other chars may be alphanumeric, underscore, or dot
          valid = false;
        }

        if (valid) {
          newStr = newStr + c;
        }
        else {
          newStr = newStr + "_";
        }
      }

      return newStr;
    }

    /// <summary>
    /// Same cleaning as above, but formValidVars remembers each original string's cleaned name so
    /// that distinct inputs never share an output.
    /// </summary>
    public static string formValidName(Hashtable formValidVars, string str){
      if (str == null) { return null; } 

      string newStr = "";
      for (int i = 0; i < str.Length; i++) {
        char c = str[i];
        bool valid = true;

        if (i == 0) {
          if (!Char.IsLetter(c) && c != '_') {   // First char must be a letter
            valid = false;
          }
        }
        else if (!Char.IsLetterOrDigit(c) && c != '_' && c != '.') {     // Other chars may be alphanumeric, underscore, or dot
          valid = false;
        }

        if (valid) {
          newStr = newStr + c;
        }
        else {
          newStr = newStr + "_";
        }
      }

      // The unsuffixed cleaned text is kept so each retry appends a fresh counter to it instead of
      // stacking suffixes.
      string base_name = newStr;

      // add to hash table
      if (!formValidVars.Contains(str)) {
        int count = 1;
        // ContainsValue scans all stored names; e.g. if "a-b" already maps to "a_b", then "a b"
        // tries "a_b", then gets "a_b_1".
        while (formValidVars.ContainsValue(newStr)) {
          newStr = base_name + "_" + count;
          count++;
        }

        formValidVars.Add(str, newStr);
      }

      // Reads the mapping just added or stored earlier, which is why an already-known input
      // returns its first result.
      return formValidVars[str].ToString();
    }

    /// <summary> Converts a string into a LANVEMEXType </summary>
    public static LANVEMEXType parseType(string typeStr){

      // Matching is case-insensitive, e.g. "Integer[]" gives INT_ARRAY; the error message shows
      // the lower-cased word.
      string type = typeStr.ToLower();

      if (type == "double"){
        return LANVEMEXType.DOUBLE;
      }
      // "long" is accepted as an alias and maps to the same INT type.
      if (type == "int" || type == "integer" || type == "long") {
        return LANVEMEXType.INT;
      }
      if (type == "str" || type == "string"){
        return LANVEMEXType.STRING;
      }
      if (type == "bool" || type == "boolean") {
        return LANVEMEXType.BOOLEAN;
      }
      if (type == "file") {
        return LANVEMEXType.FILE;
      }
      if (type == "double[]") {
        return LANVEMEXType.DOUBLE_ARRAY;
      }
      if (type == "int[]" || type == "integer[]" || type == "long[]") {
        return LANVEMEXType.INT_ARRAY;
      }
      if (type == "boolean[]" || type == "bool[]") {
        return LANVEMEXType.BOOLEAN_ARRAY;
      }
      if (type == "string[]") {
        return LANVEMEXType.STRING_ARRAY;
      }
      if (type == "file[]") {
        return LANVEMEXType.FILE_ARRAY;
      }
      
      throw new LANVEMEXException("Could not parse type", "Invalid type: \"" + type + "\"");
    }

    /// <summary>
    /// Gives one fixed word per type; every word here except "none" parses back to the same type
    /// through parseType.
    /// </summary>
    public static string typeToString(LANVEMEXType type) {
      if (type == LANVEMEXType.DOUBLE) {
        return "double";
      }
      if (type == LANVEMEXType.DOUBLE_ARRAY) {
        return "double[]";
      }
      if (type == LANVEMEXType.INT) {
        return "integer";
      }
      if (type == LANVEMEXType.INT_ARRAY) {
        return "integer[]";
      }
      if (type == LANVEMEXType.BOOLEAN) {
        return "bool";
      }
      if (type == LANVEMEXType.NONE) {
        return "none";
      }
      if (type == LANVEMEXType.BOOLEAN_ARRAY) {
        return "bool[]";
      }
      if (type == LANVEMEXType.FILE) {
        return "file";
      }
      if (type == LANVEMEXType.FILE_ARRAY) {
        return "file[]";
      }
      if (type == LANVEMEXType.STRING_ARRAY) {
        return "string[]";
      }
      // STRING and any value not tested above both end up here.
      return "string"; 
    }

    /// <summary> Converts a string into a LANVEMEXState </summary>
    public static LANVEMEXState parseState(string stateStr){
      // Only the three words input, output and group are accepted, in any letter case.
      string state = stateStr.ToLower();

      if (state == "input") { return LANVEMEXState.INPUT; }
      if (state == "output") { return LANVEMEXState.OUTPUT; }
      if (state == "group") { return LANVEMEXState.GROUP; }

      throw new LANVEMEXException("Could not parse state", "Invalid state: \"" + state + "\"");
    }

    /// <summary>  Checks if this variable is a group </summary>
    public bool isGroup {
      get { return (state == LANVEMEXState.GROUP ? true : false); }
    }
    /// <summary>  Checks if this variable is an input </summary>
    public bool isInput {
      get { return (state == LANVEMEXState.INPUT ? true : false); }

    }
    /// <summary> Represents the state as a string (ie "input") </summary>
    public string stateString {
      get {
        if (state == LANVEMEXState.INPUT) { return "input"; }
        if (state == LANVEMEXState.OUTPUT) { return "output"; }
        // Any state other than INPUT or OUTPUT is reported as "group".
        return "group";
      }
      // Setting runs parseState, so an unknown word throws and leaves the state unchanged.
      set { this.state = parseState(value); }
    }
    /// <summary> Represents the type as a string (ie "double") </summary>
    public string typeString {
      get { return typeToString(this.type); }
      // Setting runs parseType, so a word that does not parse throws and leaves the type
      // unchanged.
      set { this.type = parseType(value); }
    }    

    /// <summary> Guesses the type of a value (can be expensive) </summary>
    public static LANVEMEXType guessType(string value){
      // Only lower-case "true" and "false" count as boolean; "True" fails both numeric parses and
      // comes back as STRING.
      if (value == "true" || value == "false"){
        return LANVEMEXType.BOOLEAN;
      }

      // Integers are tried before doubles, so "42" gives INT, "4.2" gives DOUBLE, and "3000000000"
      // overflows Int32 and falls through to DOUBLE; both parses use the current culture.
      try { int i = Int32.Parse(value); return LANVEMEXType.INT; } catch (Exception) { }
      try { double d = Double.Parse(value); return LANVEMEXType.DOUBLE; } catch (Exception) { }
      // Text that neither parse accepts, such as "abc", is reported as STRING.
      return LANVEMEXType.STRING;
    }

    /// <summary> Returns a string representation of this variable </summary>
    public override string ToString(){
      // Example: a double input named x with default 1.5 and units m prints as x (double) = 1.5
      // input units="m".
      string ret = name + " (" + typeString + ") = ";
      // Only STRING defaults are quoted, so an empty string default still shows as "".
      if (type == LANVEMEXType.STRING) {
        ret = ret + "\"" + defaultValue + "\"";
      }
      else {
        ret = ret + defaultValue;
      }

      ret = ret + " " + stateString;
      // Empty attributes are omitted, so the text lists only the attributes that were actually
      // set.
      if (units != "") {
        ret = ret + " units=\"" + units + "\"";
      }
      if (format != "") {
        ret = ret + " format=\"" + format + "\"";
      }
      if (lowerBound != "") {
        ret = ret + " lowerBound=\"" + lowerBound + "\"";
      }
      if (upperBound != "") {
        ret = ret + " upperBound=\"" + upperBound + "\"";
      }
      if (enumValues != "") {
        ret = ret + " enumValues=\"" + enumValues + "\"";
      }
      if (enumAliases != "") {
        ret = ret + " enumAliases=\"" + enumAliases + "\"";
      }
      return ret;
    }

    /// <summary> Converts an IVariable into a LANVEMEXVariable.  This works on all basic variable types and arrays </summary>
    public static LANVEMEXVarInfo fromIVariable(IVariable ivar) {
      // Fields not copied below keep their defaults, such as empty strings and numDimensions 1.
      LANVEMEXVarInfo mvar = new LANVEMEXVarInfo();

      // First paste over all the important stuff
      mvar.name = ivar.getName();

      // Any variable that is not an input to its component is stored as OUTPUT; GROUP is never
      // produced here.
      if (ivar.isInputToComponent()) {
        mvar.state = LANVEMEXState.INPUT;
      }
      else {
        mvar.state = LANVEMEXState.OUTPUT;
      }
      // The type has to be set before the switch, because it chooses which interface ivar is cast
      // to; a type word parseType does not know throws here.
      mvar.typeString = ivar.getType();

      /// by variable type

      switch (mvar.type) {
        case LANVEMEXType.DOUBLE: {
            IDoubleVariable dvar = (IDoubleVariable)ivar;
            mvar.units = dvar.units;
            mvar.description = dvar.description;
            // Bounds are copied as text only when the source has them, so an unbounded side stays
            // "" and ToString omits it.
            if (dvar.hasUpperBound()) { mvar.upperBound = "" + dvar.upperBound; }
            if (dvar.hasLowerBound()) { mvar.lowerBound = "" + dvar.lowerBound; }
            mvar.enumValues = dvar.enumValues;
            mvar.enumAliases = dvar.enumAliases;
            mvar.format = dvar.format;
          }
          break;

        case LANVEMEXType.INT: {
            IIntegerVariable ivar2 = (IIntegerVariable)ivar;
            mvar.units = ivar2.units;
            mvar.description = ivar2.description;
            if (ivar2.hasUpperBound()) { mvar.upperBound = "" + ivar2.upperBound; }
            if (ivar2.hasLowerBound()) { mvar.lowerBound = "" + ivar2.lowerBound; }
            mvar.enumValues = ivar2.enumValues;
            mvar.enumAliases = ivar2.enumAliases;
            mvar.format = ivar2.format;
          }
          break;

        case LANVEMEXType.STRING: {
            IStringVariable svar = (IStringVariable)ivar;
            mvar.description = svar.description;
            mvar.enumValues = svar.enumValues;
            mvar.enumAliases = svar.enumAliases;
          }
          break;

        case LANVEMEXType.BOOLEAN: {
            IBooleanVariable bvar = (IBooleanVariable)ivar;
            mvar.description = bvar.description;
          }
          break;

        case LANVEMEXType.FILE: {
            IFileVariable fvar = (IFileVariable)ivar;
            mvar.description = fvar.description;
            // Only FILE copies isBinary and fileExtension; other types leave isBinary false.
            mvar.isBinary = fvar.isBinary;
            mvar.fileExtension = fvar.fileExtension;
          }
          break;

        case LANVEMEXType.DOUBLE_ARRAY: {
            IDoubleArray darr = (IDoubleArray)ivar;
            mvar.units = darr.units;
            mvar.description = darr.description;
            mvar.numDimensions = darr.numDimensions;

            // The else branches format the bound with ToString in the current culture.
            if(!darr.hasUpperBound()){mvar.upperBound = "";}
            else {mvar.upperBound = darr.upperBound.ToString();}
            if(!darr.hasLowerBound()){mvar.lowerBound = "";}
            else { mvar.lowerBound = darr.lowerBound.ToString(); }

            mvar.format = darr.format;
            mvar.enumValues = darr.enumValues;
            mvar.enumAliases = darr.enumAliases;
          }
          break;

        case LANVEMEXType.INT_ARRAY: {
            IIntegerArray iarr = (IIntegerArray)ivar;
            mvar.units = iarr.units;
            mvar.description = iarr.description;
            mvar.numDimensions = iarr.numDimensions;

            if (!iarr.hasUpperBound()) { mvar.upperBound = ""; }
            else { mvar.upperBound = iarr.upperBound.ToString(); }
            if (!iarr.hasLowerBound()) { mvar.lowerBound = ""; }
            else { mvar.lowerBound = iarr.lowerBound.ToString(); }

            mvar.format = iarr.format;
            mvar.enumValues = iarr.enumValues;
            mvar.enumAliases = iarr.enumAliases;
          }
          break;

        case LANVEMEXType.BOOLEAN_ARRAY: {
            IBooleanArray barr = (IBooleanArray)ivar;
            mvar.description = barr.description;
            mvar.numDimensions = barr.numDimensions;
          }
          break;

        case LANVEMEXType.STRING_ARRAY: {
            IStringArray sarr = (IStringArray)ivar;
            mvar.description = sarr.description;
            mvar.numDimensions = sarr.numDimensions;
            mvar.enumValues = sarr.enumValues;
            mvar.enumAliases = sarr.enumAliases;
          }
          break;

        // FILE_ARRAY copies nothing beyond name, state and type, so even its description stays
        // empty.
        case LANVEMEXType.FILE_ARRAY: {
            // don't do anything!
          }
          break;

        case LANVEMEXType.NONE: {
            // don't do anything!
          }
          break;
      }
      return mvar;
    }
  }

  /** Variable Info Change Event **/
  public class LANVEMEXVarInfoEventArgs : EventArgs {
    public LANVEMEXVarInfo varInfo;
    public LANVEMEXVarInfoAction action;
    /// <summary>
    /// Defaults to NONE, so an event that does not name an item reports none.
    /// </summary>
    public LANVEMEXVarInfoItem item = LANVEMEXVarInfoItem.NONE;
  }

  /** Release Type Assembly Attribute **/
  [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false)]
  public class ReleaseTypeAttribute : Attribute {
    public LANVEMEXVersion version;
    public ReleaseTypeAttribute(string url, string version, int build) {
      // Captures the first "/MCAS/<branches|devel|tags>/<segment>" in the URL; group 1 is the
      // folder kind and group 2 the next path segment.
      Match m = Regex.Match(url, "/MCAS/(branches|devel|tags)/([^/]*)");
      // Only a tags folder gives FINAL; a branches or devel folder, or no match at all, gives
      // BETA.
      ReleaseType type = (m.Success && m.Groups[1].Value == "tags") ? ReleaseType.FINAL : ReleaseType.BETA;
      // The release name is the segment after the folder, e.g. "/MCAS/branches/foo/src" gives BETA
      // named "foo"; a FINAL URL or one with no match gets "".
      string name = (type != ReleaseType.FINAL && m.Success) ? m.Groups[2].Value : "";
      this.version = new LANVEMEXVersion(version, type, name, build);
    }
  }

  [Serializable] public class LANVEMEXVersion
  {
    private ReleaseType _releaseType;
    private string _releaseName;
    private int _build;
    /// <summary>
    /// Not serialized, so after deserialization the host is null and the .noBeta checks are skipped
    /// until setHost is called again.
    /// </summary>
    [NonSerialized] private LANVEMEXModelCenterHost _host;
    /// <summary>
    /// Holds major, minor and patch; each slot stays 0 unless the constructor parses a value for
    /// it.
    /// </summary>
    private int[] _version = new int[3];

    public LANVEMEXVersion(string version, ReleaseType releaseType, string releaseName, int build)
    {
      try
      {
        // Each component is prefixed with "0" so an empty piece parses as 0, e.g. "2." gives 2.0.0
        // and "" gives 0.0.0.
        string[] components = version.Split(new char[] { '.' });
        // More than three components match no case, so the version stays 0.0.0 without an error.
        switch (components.Length)
        {
          case 1:
            _version[0] = Int32.Parse("0" + components[0]);
            _version[1] = 0;
            _version[2] = 0;
            break;
          case 2:
            _version[0] = Int32.Parse("0" + components[0]);
            _version[1] = Int32.Parse("0" + components[1]);
            _version[2] = 0;
            break;
          case 3:
            _version[0] = Int32.Parse("0" + components[0]);
            _version[1] = Int32.Parse("0" + components[1]);
            _version[2] = Int32.Parse("0" + components[2]);
            break;
        }
      }
      catch (Exception e)
      {
        // Non-numeric parts such as "2.x" fail Int32.Parse and are rethrown with the bad string,
        // keeping the original exception as the inner one.
        throw new Exception("Error: Invalid version string: " + version + "\nReason: " + e.Message, e);
      }

      this._releaseType = releaseType;
      this._build = build;
      this._releaseName = releaseName;
    }

    /// <summary>
    /// Enables the .noBeta checks in HideBeta and releaseTypeStr; without a host both leave the
    /// release label in place.
    /// </summary>
    public void setHost(LANVEMEXModelCenterHost host)
    {
      _host = host;
    }

    public int majorVersion
    {
      get { return _version[0]; }
    }

    public int minorVersion
    {
      get { return _version[1]; }
    }

    public int patchVersion
    {
      get { return _version[2]; }
    }

    public int[] version
    {
      // Returns the internal array itself, so a caller that writes to it changes this version.
      get { return _version; }
    }

    public int build
    {
      get { return _build; }
    }

    public string versionString
    {
      get
      {
        // Example: 3.1.2 with BETA gives "3.1.2 Beta" unless HideBeta reports true.
        string version = _version[0] + "." + _version[1] + "." + this.version[2];
        if (_releaseType != ReleaseType.FINAL && !HideBeta())
        {
          version += " " + this.releaseTypeStr;
        }
        return version;
      }
    }

    public string fullVersionString
    {
      get
      {
        // Example: 3.1.2, release name "foo", BETA, build 45 gives "3.1.2 foo Beta build 45".
        string version = _version[0] + "." + _version[1] + "." + this.version[2];
        if (_releaseName != "")
        {
          version = version + " " + _releaseName;
        }
        if (_releaseType != ReleaseType.FINAL && !HideBeta())
        {
          version = version + " " + this.releaseTypeStr;
        }
        version += " build " + _build;
        return version;
      }
    }

    private bool HideBeta()
    {
      bool ret = false;

      // Needs both the host and its mc object; the file is looked for in the directory of
      // appFullPath.
      if (_host != null && _host.mc != null)
      {
        string filename = Path.GetDirectoryName(_host.mc.appFullPath) + "\\.noBeta";
        if (File.Exists(filename))
        {
          TextReader reader = null;
          try
          {
            reader = new StreamReader(filename);
            string line = reader.ReadLine();
            int monthCode = 0;
            try
            {
              // A line that is not a number, or a missing first line (Convert.ToInt32 of null
              // returns 0), leaves 0, which never equals a month from 1 to 12.
              monthCode = Convert.ToInt32(line);
            }
            catch (FormatException)
            {
            }
            // The label is hidden only when the number in the file equals the current month, so
            // the file's effect lapses when the month changes.
            ret = monthCode == DateTime.Today.Month;
          }
          finally
          {
            reader.Close();
          }
        }
      }

      return ret;
    }

    public string releaseTypeStr
    {
      get
      {
        try
        {
          if (_host != null)
          {
            // Unlike HideBeta, this looks in the ModelCenter install directory and compares the
            // first line to the month as text, so " 5" or "05" does not match May.
            string filename = _host.getModelCenterInstallDir() + "\\.noBeta";
            if (File.Exists(filename))
            {
              StreamReader sw = File.OpenText(filename);
              string line = sw.ReadLine();
              sw.Close();
              if (line == DateTime.Today.Month.ToString())
              {
                // Any file or host error is swallowed by the catch below and the normal label is
                // used.
                return "";
              }
            }
          }
        }
        catch (Exception) { }

        // FINAL gives an empty label, and any release type not listed gives "Unknown".
        switch (this._releaseType)
        {
          case ReleaseType.TECHNOLOGY_PREVIEW:
            return "Technology Preview";
          case ReleaseType.ALPHA:
            return "Alpha";
          case ReleaseType.BETA:
            return "Beta";
          case ReleaseType.RELEASE_CANDIDATE:
            return "Release Candidate";
          case ReleaseType.FINAL:
            return "";
          default:
            return "Unknown";
        }
      }
    }

    public ReleaseType releaseType
    {
      get { return _releaseType; }
    }
  }
}
