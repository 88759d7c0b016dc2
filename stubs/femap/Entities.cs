// Stand-in for FEMAP's entity objects (see model.cs): each reads and writes one kind of element of
// the model file. A list of IDs of another kind is an attribute of that kind's name (node="1 2 3");
// other indexed values are lists (rotation="0 90 0") or, for pval and mval, one attribute each (mval49).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace femap
{
    // An indexed member such as an element's Node(i), read and written through the indexer.
    public class Idx
    {
        readonly Func<int, object> get;
        readonly Action<int, object> set;

        internal Idx(Func<int, object> get, Action<int, object> set)
        {
            this.get = get;
            this.set = set;
        }

        public object this[int i]
        {
            get => get(i);
            set => set(i, value);
        }
    }

    // Get copies the attributes of the entity with that ID into this object, Put writes them back;
    // a Get of an ID that does not exist fails and leaves the object as it was.
    public class Entity
    {
        internal readonly model m;
        readonly string kind;
        internal Dictionary<string, string> a = new Dictionary<string, string>();

        internal Entity(model m, string kind)
        {
            this.m = m;
            this.kind = kind;
        }

        public int ID { get; set; }
        internal virtual XmlNode Parent => m.Root;
        internal IEnumerable<int> IDs => Parent == null ? new int[0] : model.IDs(Parent, kind);
        XmlElement Element(int id) => Parent == null ? null : model.Find(Parent, kind, id);

        public int Get(int id)
        {
            XmlElement e = Element(id);
            if (e == null) return 0;
            a = e.Attributes.Cast<XmlAttribute>().ToDictionary(x => x.Name, x => x.Value);
            ID = id;
            return -1;
        }

        public virtual int Put(int id)
        {
            if (id <= 0 || Parent == null) return 0;
            XmlElement e = Element(id) ?? (XmlElement)Parent.AppendChild(m.doc.CreateElement(kind));
            e.Attributes.RemoveAll();
            e.SetAttribute("id", model.Text(id));
            foreach (KeyValuePair<string, string> p in a.Where(p => p.Key != "id"))
                e.SetAttribute(p.Key, p.Value);
            ID = id;
            m.Save();
            return -1;
        }

        public int Exist(int id) => Element(id) == null ? 0 : -1;

        internal string S(string key) => a.TryGetValue(key, out string v) ? v : "";
        internal void S(string key, object value) => a[key] = model.Text(value);
        internal double D(string key) => model.Num(S(key));
        internal int I(string key) => (int)D(key);
        internal bool B(string key) => bool.TryParse(S(key), out bool b) && b;
        internal int[] IDList(string key) => model.Nums(S(key)).Select(d => (int)d).ToArray();
        internal Idx Values(string key) => new Idx(i => D(key + i), (i, v) => S(key + i, Convert.ToDouble(v)));

        internal Idx List(string key) => new Idx(i => model.Nums(S(key)).ElementAtOrDefault(i), (i, v) =>
        {
            List<double> list = model.Nums(S(key)).ToList();
            while (list.Count <= i) list.Add(0);
            list[i] = Convert.ToDouble(v);
            S(key, string.Join(" ", list.Select(d => model.Text(d))));
        });

        internal int IDList(string key, ref int count, ref object ids)
        {
            int[] list = IDList(key);
            count = list.Length;
            ids = list;
            return -1;
        }
    }

    public class Elem : Entity
    {
        internal Elem(model m) : base(m, "elem") { }
        public int type { get => I("type"); set => S("type", value); }
        public int topology { get => I("topology"); set => S("topology", value); }
        public int propID { get => I("propID"); set => S("propID", value); }
        public int orientID { get => I("orientID"); set => S("orientID", value); }
        public Idx Node => List("node");
        public Idx orient => List("orient");
        public int NextEmptyID => IDs.DefaultIfEmpty(0).Max() + 1;

        // Topology 2 is a triangle, 4 a quad.
        internal bool IsPlate => topology == 2 || topology == 4;

        // Right-hand normal of nodes 0, 1 and 2.
        internal double[] Normal()
        {
            femap.Node n = new femap.Node(m);
            double[][] p = IDList("node").Take(3).Select(id => { n.Get(id); return new[] { n.x, n.y, n.z }; }).ToArray();
            double[] u = { p[1][0] - p[0][0], p[1][1] - p[0][1], p[1][2] - p[0][2] };
            double[] v = { p[2][0] - p[0][0], p[2][1] - p[0][1], p[2][2] - p[0][2] };
            return new[] { u[1] * v[2] - u[2] * v[1], u[2] * v[0] - u[0] * v[2], u[0] * v[1] - u[1] * v[0] };
        }

        // Keeps node 0 and reverses the order of the others.
        internal void Reverse()
        {
            int[] nodes = IDList("node");
            Array.Reverse(nodes, 1, (topology == 2 ? 3 : 4) - 1);
            S("node", string.Join(" ", nodes));
        }
    }

    public class Node : Entity
    {
        internal Node(model m) : base(m, "node") { }
        public double x { get => D("x"); set => S("x", value); }
        public double y { get => D("y"); set => S("y", value); }
        public double z { get => D("z"); set => S("z", value); }
    }

    // A beam property's shape is a solid rectangle: shape="width height".
    public class Prop : Entity
    {
        internal Prop(model m) : base(m, "prop") { }
        public int type { get => I("type"); set => S("type", value); }
        public string title { get => S("title"); set => S("title", value); }
        public int matlID { get => I("matlID"); set => S("matlID", value); }
        public Idx pval => Values("pval");
        public int Active { get => m.ActiveID(11); set => m.SetActiveID(11, value); }
    }

    public class Matl : Entity
    {
        internal Matl(model m) : base(m, "matl") { }
        public Idx mval => Values("mval");
    }

    public class Group : Entity
    {
        internal Group(model m) : base(m, "group") { }
        public string title { get => S("title"); set => S("title", value); }
        public int NextID => IDs.Where(i => i > ID).DefaultIfEmpty(0).Min();
        public int prevID => IDs.Where(i => i < ID).DefaultIfEmpty(0).Max();
        public int First() => Get(IDs.DefaultIfEmpty(0).Min());
        public int Last() => Get(IDs.DefaultIfEmpty(0).Max());

        // Adds the set's entities of that type.
        public int SetAddOpt(int type, int setID, int option)
        {
            string key = model.Kind(type);
            S(key, string.Join(" ", IDList(key).Union(m.SetByID(setID).ids).OrderBy(i => i)));
            return -1;
        }
    }

    public class View : Entity
    {
        internal View(model m) : base(m, "view") { }
        public Idx rotation => List("rotation");
        public int Regenerate() => -1;
        public int redraw() => -1;
    }

    public class Solid : Entity
    {
        internal Solid(model m) : base(m, "solid") { }
        public int Curves(int mode, ref int count, ref object ids) => IDList("curve", ref count, ref ids);
        public int Surfaces(int mode, ref int count, ref object ids) => IDList("surface", ref count, ref ids);
    }

    public class Surface : Entity
    {
        internal Surface(model m) : base(m, "surface") { }
        public int Points(int mode, ref int count, ref object ids) => IDList("point", ref count, ref ids);

        public int Reset()
        {
            a.Clear();
            ID = 0;
            return -1;
        }
    }

    // A list of IDs that Reset and Next step through.
    public class IdList
    {
        internal readonly List<int> ids = new List<int>();
        int next;

        public int Reset()
        {
            next = 0;
            return -1;
        }

        public int Next() => next < ids.Count ? ids[next++] : 0;

        public int Count() => ids.Count;
    }

    // A set of IDs, in ascending order; the model knows each set by its ID.
    public class Set : IdList
    {
        readonly model m;

        internal Set(model m)
        {
            this.m = m;
            ID = m.Register(this);
        }

        public int ID { get; }

        // Answered with IDs; only those of existing entities of that type are added.
        public int Select(zDataType type, bool clear, string title)
        {
            double[] answer = model.Ask(title, a => true);
            if (answer == null) return 2;
            if (clear) ids.Clear();
            foreach (int id in answer.Select(d => (int)d).Intersect(model.IDs(m.Root, model.Kind((int)type))))
                Add(id);
            return -1;
        }

        public int Add(int id)
        {
            if (!ids.Contains(id))
            {
                ids.Add(id);
                ids.Sort();
            }
            return -1;
        }

        public int AddAll(int type)
        {
            foreach (int id in model.IDs(m.Root, model.Kind(type)))
                Add(id);
            return -1;
        }

        // Adds the ID where an entity of that type has it.
        public int AddRule(int id, int type) => model.Find(m.Root, model.Kind(type), id) == null ? 0 : Add(id);

        public int First()
        {
            Reset();
            return Next();
        }
    }

    // A list of IDs that Sort orders by the values that AddReal gave them. It has no Select.
    public class SortSet : IdList
    {
        readonly Dictionary<int, double[]> keys = new Dictionary<int, double[]>();

        public int AddReal(int id, double r1, double r2, double r3)
        {
            if (!keys.ContainsKey(id)) ids.Add(id);
            keys[id] = new[] { r1, r2, r3 };
            return -1;
        }

        public int Sort(bool ascending)
        {
            ids.Sort((p, q) => StructuralComparisons.StructuralComparer.Compare(keys[p], keys[q]) * (ascending ? 1 : -1));
            return -1;
        }
    }
}
