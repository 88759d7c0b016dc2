// Stand-in for FEMAP's output objects (see model.cs). An output set is an <out_case> element of the
// model file holding its output vectors as <vector> elements; a vector's values are entity:value
// pairs (values="1:10.5 2:-3"), and a vector with corners lists its corner vectors' IDs (corner="...").
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace femap
{
    public class OutputSet : Entity
    {
        internal OutputSet(model m) : base(m, "out_case") { }
        public string title { get => S("title"); set => S("title", value); }
        public int analysis { get => I("analysis"); set => S("analysis", value); }
        public double value { get => D("value"); set => S("value", value); }
        public int Active { get => m.ActiveID(28); set => m.SetActiveID(28, value); }
    }

    public class Output : Entity
    {
        string[] cornerValues = new string[0];

        internal Output(model m) : base(m, "vector") { }

        // The output set of the vector; 0 means the active one.
        public int setid { get; set; }
        internal override XmlNode Parent => model.Find(m.Root, "out_case", setid == 0 ? m.ActiveID(28) : setid);

        public string title { get => S("title"); set => S("title", value); }
        public int category { get => I("category"); set => S("category", value); }
        public int location { get => I("location"); set => S("location", value); }
        public bool nonlinear { get => B("nonlinear"); set => S("nonlinear", value); }
        public int hascomponent { get => I("hascomponent"); set => S("hascomponent", value); }
        public bool centroidtotal { get => B("centroidtotal"); set => S("centroidtotal", value); }
        public Idx component => List("component");

        static string Pairs(int count, object ids, object values) =>
            string.Join(" ", model.Vec(ids).Zip(model.Vec(values), (id, v) => model.Text((int)id) + ":" + model.Text(v)).Take(count));

        // The value of one entity; 0 where the vector has none.
        internal double Value(int id)
        {
            GetOutputList(out int[] ids, out double[] values);
            int i = Array.IndexOf(ids, id);
            return i < 0 ? 0 : values[i];
        }

        void GetOutputList(out int[] ids, out double[] values)
        {
            string[][] pairs = S("values").Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(p => p.Split(':')).ToArray();
            ids = pairs.Select(p => (int)model.Num(p[0])).ToArray();
            values = pairs.Select(p => model.Num(p[1])).ToArray();
        }

        public int GetOutputList(ref int count, ref object ids, ref object values)
        {
            GetOutputList(out int[] entityIDs, out double[] entityValues);
            count = entityIDs.Length;
            ids = entityIDs;
            values = entityValues;
            return -1;
        }

        public int PutOutputList(int count, object ids, object values)
        {
            S("values", Pairs(count, ids, values));
            return -1;
        }

        // Starts a new vector of element values in output set setID.
        public int InitScalarAtElem(int setID, int vectorID, string title, int category, bool nonlinear)
        {
            a = new Dictionary<string, string>();
            cornerValues = new string[0];
            setid = setID;
            ID = vectorID;
            this.title = title;
            this.category = category;
            location = 8;
            this.nonlinear = nonlinear;
            return -1;
        }

        public int InitElemWithCorner(int setID, int vectorID, int corner1, int corner2, int corner3, int corner4,
            int corner5, int corner6, int corner7, int corner8, string title, int category, bool nonlinear)
        {
            InitScalarAtElem(setID, vectorID, title, category, nonlinear);
            S("corner", string.Join(" ", corner1, corner2, corner3, corner4, corner5, corner6, corner7, corner8));
            return -1;
        }

        // The centroid values go to this vector, the corner values to the corner vectors when Put.
        public int PutElemWithCorner(int count, int corners, object ids, object centroid, object values1, object values2,
            object values3, object values4, object values5, object values6, object values7, object values8)
        {
            PutOutputList(count, ids, centroid);
            cornerValues = new[] { values1, values2, values3, values4, values5, values6, values7, values8 }
                .Take(corners).Select(v => Pairs(count, ids, v)).ToArray();
            return -1;
        }

        public override int Put(int id)
        {
            int rc = base.Put(id);
            int[] cornerIDs = IDList("corner");
            for (int i = 0; rc == -1 && i < cornerValues.Length; i++)
            {
                if (cornerIDs.ElementAtOrDefault(i) == 0) continue;
                Output corner = new Output(m) { setid = setid };
                corner.Get(cornerIDs[i]);
                corner.S("values", cornerValues[i]);
                corner.Put(cornerIDs[i]);
            }
            return rc;
        }
    }

    // Columns of vector values: Populate reads them from the vectors, Save writes them back.
    public class Results
    {
        class Column
        {
            internal Output vector;
            internal int count;
            internal object ids, values;
        }

        readonly model m;
        readonly List<Column> columns = new List<Column>();

        internal Results(model m)
        {
            this.m = m;
        }

        Output Vector(int setID) => new Output(m) { setid = setID };

        // Puts the IDs of the output set's vectors into the set with ID vectorSetID.
        public int VectorsV2(int setID, int vectorSetID, bool all)
        {
            foreach (int id in Vector(setID).IDs)
                m.SetByID(vectorSetID).Add(id);
            return -1;
        }

        public int clear()
        {
            columns.Clear();
            return -1;
        }

        // A vector's category is its zOutputType.
        public int VectorInfoV2(int setID, int vectorID, out string title, out zOutputType outputType,
            out bool nonlinear, out bool centroidTotal, out int location)
        {
            Output vector = Vector(setID);
            int rc = vector.Get(vectorID);
            title = vector.title;
            outputType = (zOutputType)vector.category;
            nonlinear = vector.nonlinear;
            centroidTotal = vector.centroidtotal;
            location = vector.location;
            return rc;
        }

        // Hands back the index of the new column in columnIndices.
        public int AddColumnV2(int setID, int vectorID, bool components, out int location, out object columnIndices)
        {
            Output vector = Vector(setID);
            location = 0;
            columnIndices = null;
            if (vector.Get(vectorID) != -1) return 0;
            location = vector.location;
            columns.Add(new Column { vector = vector });
            columnIndices = new[] { columns.Count - 1 };
            return -1;
        }

        public int Populate()
        {
            foreach (Column c in columns)
                c.vector.GetOutputList(ref c.count, ref c.ids, ref c.values);
            return -1;
        }

        public int GetColumn(int column, out object ids, out object values)
        {
            ids = columns[column].ids;
            values = columns[column].values;
            return -1;
        }

        public int NumberOfRows() => columns.Select(c => c.count).DefaultIfEmpty(0).Max();

        public int SetColumn(int column, int rows, object ids, object values)
        {
            columns[column].count = rows;
            columns[column].ids = ids;
            columns[column].values = values;
            return -1;
        }

        public int Save()
        {
            foreach (Column c in columns)
            {
                c.vector.PutOutputList(c.count, c.ids, c.values);
                c.vector.Put(c.vector.ID);
            }
            return -1;
        }
    }

    public enum zBeamCalculatorStressComponent
    {
        FBMC_SC_VONMISES
    }

    // Stress in a beam from the forces at one end, in the output set's vectors 3101 (axial force),
    // 3102 (moment in plane 1) and 3103 (moment in plane 2) for end A, 3201 to 3203 for end B, and the
    // rectangle of its property's shape. Without shear, von Mises is the largest |N/A + M1 y/I1 + M2 z/I2|
    // at the four corners.
    public class BeamCalculator
    {
        readonly model m;

        internal BeamCalculator(model m)
        {
            this.m = m;
        }

        // 0 is end A, 1 end B.
        public int Position { get; set; }
        public int MeshFactor { get; set; }
        public int Element { get; set; }

        // A negative outputSetID names one output set, as a negative ID names one entity in feDelete.
        public int CalculateStress(int outputSetID, zBeamCalculatorStressComponent component, ref int numPoints,
            ref object pointY, ref object pointZ, ref object stress, ref object axialForce, ref object moment1, ref object moment2)
        {
            Elem elem = m.feElem;
            Prop prop = m.feProp;
            if (elem.Get(Element) != -1 || prop.Get(elem.propID) != -1) return 0;
            double[] shape = model.Nums(prop.S("shape"));
            if (shape.Length < 2) return 0;
            double width = shape[0], height = shape[1];
            Output vector = new Output(m) { setid = -outputSetID };
            double[] f = Enumerable.Range(1, 3)
                .Select(i => vector.Get(3000 + 100 * (Position + 1) + i) == -1 ? vector.Value(Element) : 0).ToArray();
            double area = width * height, i1 = width * Math.Pow(height, 3) / 12, i2 = height * Math.Pow(width, 3) / 12;
            var worst = new[] { -1, 1 }.SelectMany(sy => new[] { -1, 1 }, (sy, sz) => new { y = sy * height / 2, z = sz * width / 2 })
                .Select(p => new { p.y, p.z, s = Math.Abs(f[0] / area + f[1] * p.y / i1 + f[2] * p.z / i2) })
                .OrderByDescending(p => p.s).First();
            numPoints = 1;
            pointY = new[] { worst.y };
            pointZ = new[] { worst.z };
            stress = new[] { worst.s };
            axialForce = new[] { f[0] };
            moment1 = new[] { f[1] };
            moment2 = new[] { f[2] };
            return -1;
        }
    }
}
