// Stand-in for FEMAP, the host program that the tools attach to; FEMAP itself cannot run here.
// The model lives in an XML file named by the environment variable FEMAP_MODEL (README.md shows it):
// it is loaded when a tool attaches, and every change is written back to it at once. Messages are
// printed on standard output; each dialog prints its title and reads its answer as one line from
// standard input, where an empty line or the end of input is Cancel. Return codes are zReturnCode's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;

namespace femap
{
    public class model
    {
        internal readonly XmlDocument doc = new XmlDocument();
        readonly string path;
        readonly Dictionary<int, Set> sets = new Dictionary<int, Set>();

        model(string path)
        {
            this.path = path;
            doc.Load(path);
        }

        internal static model Attach()
        {
            string path = Environment.GetEnvironmentVariable("FEMAP_MODEL");
            if (!File.Exists(path))
                throw new InvalidOperationException("No FEMAP session: FEMAP_MODEL names no model file.");
            return new model(path);
        }

        // The model file: entities are elements named by their zDataType without "FT_" (node, elem,
        // prop, group, out_case ...), with an id and attributes named as the members that read them.
        internal XmlElement Root => doc.DocumentElement;
        internal void Save() => doc.Save(path);
        internal static string Kind(int type) => ((zDataType)type).ToString().Substring(3).ToLowerInvariant();
        internal static IEnumerable<XmlElement> All(XmlNode parent, string kind) => parent.SelectNodes(kind).Cast<XmlElement>();
        static int Id(XmlElement e) => (int)Num(e.GetAttribute("id"));
        internal static IEnumerable<int> IDs(XmlNode parent, string kind) => All(parent, kind).Select(Id);
        internal static XmlElement Find(XmlNode parent, string kind, int id) => All(parent, kind).FirstOrDefault(e => Id(e) == id);
        XmlElement Named(string kind, string name) => All(Root, kind).FirstOrDefault(e => e.GetAttribute("name") == name);
        XmlElement Child(string name) => Root[name] ?? (XmlElement)Root.AppendChild(doc.CreateElement(name));

        internal static double Num(string s) => string.IsNullOrEmpty(s) ? 0 : double.Parse(s, CultureInfo.InvariantCulture);
        internal static double[] Nums(string s) => (s ?? "").Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(Num).ToArray();
        internal static double[] Vec(object list) => ((IEnumerable)list).Cast<object>().Select(Convert.ToDouble).ToArray();
        internal static string Text(object v) => v is double d ? d.ToString("R", CultureInfo.InvariantCulture) : Convert.ToString(v, CultureInfo.InvariantCulture);

        // Sets the name and value pairs on the element and saves; fails where there is no element.
        int Write(XmlElement e, params object[] attributes)
        {
            if (e == null) return 0;
            for (int i = 0; i < attributes.Length; i += 2)
                e.SetAttribute((string)attributes[i], Text(attributes[i + 1]));
            Save();
            return -1;
        }

        int Add(XmlNode parent, string kind, params object[] attributes) =>
            Write((XmlElement)parent.AppendChild(doc.CreateElement(kind)), attributes);

        int Remove(XmlElement e)
        {
            if (e == null) return 0;
            e.ParentNode.RemoveChild(e);
            Save();
            return -1;
        }

        internal int ActiveID(int type) => (int)Num(Child("active").GetAttribute(Kind(type)));

        internal void SetActiveID(int type, int id) => Write(Child("active"), Kind(type), id);

        public Idx Info_ActiveID => new Idx(type => ActiveID(type), (type, id) => SetActiveID(type, Convert.ToInt32(id)));

        internal int Register(Set set)
        {
            sets[sets.Count + 1] = set;
            return sets.Count;
        }

        internal Set SetByID(int id) => sets[id];

        public Set feSet => new Set(this);
        public SortSet feSort => new SortSet();
        public Elem feElem => new Elem(this);
        public Node feNode => new Node(this);
        public Prop feProp => new Prop(this);
        public Matl feMatl => new Matl(this);
        public Group feGroup => new Group(this);
        public View feView => new View(this);
        public Solid feSolid => new Solid(this);
        public Surface feSurface => new Surface(this);
        public OutputSet feOutputSet => new OutputSet(this);
        public Output feOutput => new Output(this);
        public Results feResults => new Results(this);
        public BeamCalculator feBeamCalculator => new BeamCalculator(this);

        public int feAppMessage(zMessageColor color, string message)
        {
            Console.WriteLine(message);
            return -1;
        }

        public int feAppMessageBox(int buttons, string message) => feAppMessage(zMessageColor.FCM_NORMAL, message);

        // Prints the title and reads a line of numbers, again until one fits; null is Cancel.
        internal static double[] Ask(string title, Func<double[], bool> fits)
        {
            while (true)
            {
                Console.WriteLine(title);
                string line = Console.ReadLine();
                if (string.IsNullOrWhiteSpace(line)) return null;
                double[] answer;
                try { answer = Nums(line.Replace(',', ' ')); }
                catch (FormatException) { continue; }
                if (fits(answer)) return answer;
            }
        }

        public int feCoordPick(string title, ref object xyz)
        {
            double[] answer = Ask(title, a => a.Length == 3);
            if (answer == null) return 2;
            xyz = answer;
            return -1;
        }

        // Answered as the base point and the direction: six numbers.
        public int feVectorPick(string title, bool showLength, ref double length, ref object vectorBase, ref object direction)
        {
            double[] answer = Ask(title, a => a.Length == 6);
            if (answer == null) return 2;
            vectorBase = answer.Take(3).ToArray();
            direction = answer.Skip(3).ToArray();
            length = Math.Sqrt(answer.Skip(3).Sum(c => c * c));
            return -1;
        }

        public int feGetReal(string title, double min, double max, ref double value)
        {
            double[] answer = Ask(title, a => a.Length == 1 && a[0] >= min && a[0] <= max);
            if (answer == null) return 2;
            value = answer[0];
            return -1;
        }

        // Only the check against the vector is done: plate elements whose normal points against it
        // are reversed.
        public int feCheckElemNormal(int setID, int method, bool fix, bool useVector, bool useCenter, object vector)
        {
            double[] v = Vec(vector);
            Elem elem = feElem;
            foreach (int id in sets[setID].ids)
                if (elem.Get(id) == -1 && elem.IsPlate && elem.Normal().Zip(v, (a, b) => a * b).Sum() < 0)
                {
                    elem.Reverse();
                    elem.Put(id);
                }
            return -1;
        }

        // A negative ID deletes that one entity; else the entities in the set with that ID.
        public int feDelete(int type, int setID)
        {
            IEnumerable<int> ids = setID < 0 ? new[] { -setID } : sets[setID].ids.ToArray();
            foreach (int id in ids)
                Remove(Find(Root, Kind(type), id));
            return -1;
        }

        // Rotation about x, then y, then z by the three angles in degrees; the nine direction
        // cosines row by row.
        public int feRotationToDirCos(object angles, ref object dirCos)
        {
            double[] r = Vec(angles).Select(a => a * Math.PI / 180).ToArray();
            double cx = Math.Cos(r[0]), sx = Math.Sin(r[0]), cy = Math.Cos(r[1]), sy = Math.Sin(r[1]), cz = Math.Cos(r[2]), sz = Math.Sin(r[2]);
            dirCos = new[]
            {
                cy * cz, cz * sy * sx - sz * cx, cz * sy * cx + sz * sx,
                cy * sz, sz * sy * sx + cz * cx, sz * sy * cx - cz * sx,
                -sy, cy * sx, cy * cx
            };
            return -1;
        }

        public int feMeasureDistance(object point1, object point2, ref double distance)
        {
            distance = Math.Sqrt(Vec(point1).Zip(Vec(point2), (a, b) => (a - b) * (a - b)).Sum());
            return -1;
        }

        public string ModelName => Root.GetAttribute("name");
        public double Info_GeometryScale => Root.HasAttribute("scale") ? Num(Root.GetAttribute("scale")) : 1;
        public bool Info_ModelNeedBox => Root.SelectNodes("//@x").Count > 0;
        public double Info_ModelSizeX(int maximum) => Extent("x", maximum);
        public double Info_ModelSizeY(int maximum) => Extent("y", maximum);
        public double Info_ModelSizeZ(int maximum) => Extent("z", maximum);

        double Extent(string axis, int maximum)
        {
            IEnumerable<double> c = Root.SelectNodes("//@" + axis).Cast<XmlAttribute>().Select(a => Num(a.Value)).DefaultIfEmpty(0);
            return maximum == 0 ? c.Min() : c.Max();
        }

        public int feAppGetActiveView(ref int viewID)
        {
            viewID = ActiveID(22);
            return -1;
        }

        public int feViewRegenerate(int viewID) => -1;
        public int Regenerate() => -1;
        public int feAppStatusShow(bool show, int total) => -1;
        public int feAppStatusUpdate(int done) => -1;
        public int feAppVisible(bool visible) => -1;
        public int feAppBringToTop(bool top, int window) => -1;

        // The setting FEMAP_EXEPATH names the program folder; without it, the model file's folder.
        public string ExePath
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable("FEMAP_EXEPATH") ?? Path.GetDirectoryName(Path.GetFullPath(path));
                return folder.EndsWith("/") || folder.EndsWith("\\") ? folder : folder + "/";
            }
        }

        public string Pref_StartupProg
        {
            get => Child("preferences").GetAttribute("startupprog");
            set => Write(Child("preferences"), "startupprog", value);
        }

        public bool Pref_RunProgNewModels
        {
            get => Child("preferences").GetAttribute("runprognewmodels") == "True";
            set => Write(Child("preferences"), "runprognewmodels", value);
        }

        public int feDeleteToolbar(string name) => Remove(Named("toolbar", name));

        public int feAddToolbar(string name, int dock) => Named("toolbar", name) != null ? 0 : Add(Root, "toolbar", "name", name);

        public int feDeleteUserCommand(string name) => Remove(Named("usercommand", name));

        public int feAddUserCommand(string name, string program, string dir, string args)
        {
            Remove(Named("usercommand", name));
            return Add(Root, "usercommand", "name", name, "program", program, "dir", dir, "args", args);
        }

        // Each button gets its own ID, handed back through buttonID.
        public int feAddToolbarUserCommand(string toolbar, int position, string command, string title, ref int buttonID)
        {
            XmlElement bar = Named("toolbar", toolbar);
            if (bar == null) return 0;
            buttonID = Root.SelectNodes("//button/@id").Cast<XmlAttribute>().Select(a => (int)Num(a.Value)).DefaultIfEmpty(0).Max() + 1;
            return Add(bar, "button", "id", buttonID, "command", command, "title", title);
        }

        XmlElement Button(int id) => (XmlElement)Root.SelectSingleNode("toolbar/button[@id='" + id + "']");

        public int feSetToolbarCommandBitmap(int buttonID, string bitmap) => Write(Button(buttonID), "bitmap", bitmap);

        public int feSetToolbarCommandTitle(string toolbar, int buttonID, string title, string hint, string details) =>
            Write(Button(buttonID), "title", title, "hint", hint, "details", details);
    }
}
