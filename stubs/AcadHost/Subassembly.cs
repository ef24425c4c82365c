// The host's part of building a corridor: SUBASSEMBLY loads a subassembly class from an assembly, sets the
// corridor state (station, offset, elevation, parameters given as name=value, targets from the drawing), calls its
// entry points as Civil 3D does (GetLogicalNames, GetInputParameters, GetOutputParameters, Draw) and prints the
// points, links and shapes it made, its output parameters and the messages it recorded.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.Runtime;

namespace AcadHost
{
    public static class SubassemblyCommands
    {
        static Document Doc => Application.DocumentManager.MdiActiveDocument;
        static void Say(string s) => Host.Current.Output.WriteLine(s);
        static readonly CultureInfo inv = CultureInfo.InvariantCulture;
        /// <summary>The corridor state of the last SUBASSEMBLY run.</summary>
        public static CorridorState LastState { get; private set; }

        static string Ask(string prompt)
        {
            var r = Doc.Editor.GetString(new PromptStringOptions(prompt) { AllowSpaces = true });
            return r.Status == PromptStatus.OK ? r.StringResult.Trim() : null;
        }

        /// <summary>SUBASSEMBLY: assembly file, class name, "station,offset,elevation", then name=value lines
        /// (parameters, targets by handle or name; Mode=Layout, Baseline=alignment, SubassemblyOffset=) up to an empty line.</summary>
        [CommandMethod("SUBASSEMBLY")]
        public static void Subassembly()
        {
            var file = Ask("Subassembly assembly file: ");
            if (string.IsNullOrEmpty(file)) return;
            var name = Ask("Subassembly class: ");
            if (string.IsNullOrEmpty(name)) return;
            var asm = Assembly.LoadFrom(Path.GetFullPath(file));
            Type[] types;
            try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
            var type = types.FirstOrDefault(t => t.FullName == name) ?? types.FirstOrDefault(t => t.Name == name);
            if (type == null) { Say("No class " + name + " in " + file); return; }

            var db = Doc.Database;
            var state = new CorridorState(db);
            var soe = (Ask("Station,offset,elevation <0,0,0>: ") ?? "").Split(',').Select(s => s.Trim()).ToArray();
            double Num(int i) => i < soe.Length && soe[i].Length > 0 ? double.Parse(soe[i], inv) : 0;
            state.CurrentStation = Num(0); state.CurrentOffset = Num(1); state.CurrentElevation = Num(2);
            // In Civil 3D the current alignment is the baseline of the corridor being built; here
            // it is the first unerased object whose class is named Alignment. Only a Baseline=
            // line replaces it, and it stays unset when the drawing has no such object.
            var firstAlignment = db.AllObjects.FirstOrDefault(o => !o.IsErased && o.GetType().Name == "Alignment");
            if (firstAlignment != null) state.CurrentAlignmentId = firstAlignment.ObjectId;

            var civil = CivilDocument.GetCivilDocument(db);
            civil.CorridorState = state;
            LastState = state;
            object sa;
            try { sa = Activator.CreateInstance(type, true); }
            catch (System.Exception ex) { Say("; error creating " + name + ": " + Inner(ex)); return; }

            // Civil 3D asks for the logical names, then the inputs and outputs with their defaults.
            if (!Call(sa, "GetLogicalNames", state)) return;
            var logical = state.ParamsLong.Select(p => Tuple.Create(p.Key, (ParamLogicalNameType)p.Value)).ToList();
            state.ParamsLong.Clear();
            if (!Call(sa, "GetInputParameters", state) || !Call(sa, "GetOutputParameters", state)) return;

            // The values the user set on the subassembly and its targets.
            string line;
            while (!string.IsNullOrEmpty(line = Ask("Parameter name=value <draw>: ")))
            {
                int eq = line.IndexOf('=');
                if (eq <= 0) { Say("Expected name=value: " + line); continue; }
                string key = line.Substring(0, eq).Trim(), val = line.Substring(eq + 1).Trim();
                try { if (!Set(state, logical, key, val)) Say("Unknown parameter " + key + " set as given."); }
                catch (System.Exception ex) when (ex is ArgumentException || ex is FormatException || ex is OverflowException) { Say("; " + key + ": " + ex.Message); }
            }

            Say(type.Name + " at station " + F(state.CurrentStation) + ", offset " + F(state.CurrentOffset) + ", elevation " + F(state.CurrentElevation) + (state.Mode == CorridorMode.Layout ? " (layout)" : ""));
            if (!Call(sa, "Draw", state)) return;
            Print(state);
        }

        static bool Call(object sa, string entry, CorridorState state)
        {
            var m = sa.GetType().GetMethod(entry, BindingFlags.Public | BindingFlags.Instance, null, Type.EmptyTypes, null);
            if (m == null) { Say("; " + entry + ": no such entry point"); return false; }
            int before = state.Messages.Count;
            bool ok = true;
            try { m.Invoke(sa, null); }
            catch (System.Exception ex) { Say("; error in " + entry + ": " + Inner(ex)); ok = false; }
            foreach (var msg in state.Messages.Skip(before)) Say(entry + ": " + msg);
            return ok;
        }

        static string Inner(System.Exception ex)
        {
            var parts = new System.Collections.Generic.List<string>();
            for (var e = ex; e != null; e = e.InnerException)
                if (!(e is TargetInvocationException)) parts.Add(e.GetType().Name + ": " + e.Message);
            return string.Join(" -> ", parts);
        }

        static ObjectId Resolve(Database db, string val)
        {
            var o = db.AllObjects.FirstOrDefault(x => !x.IsErased && string.Equals(x.GetType().GetProperty("Name")?.GetValue(x) as string, val, StringComparison.OrdinalIgnoreCase));
            if (o != null) return o.ObjectId;
            try { if (db.TryGetObjectId(Handle.Parse(val), out var id)) return id; } catch (FormatException) { } catch (ArgumentException) { }
            return ObjectId.Null;
        }

        static bool Set(CorridorState s, System.Collections.Generic.List<Tuple<string, ParamLogicalNameType>> logical, string key, string val)
        {
            switch (key.ToLowerInvariant())
            {
                case "mode": s.Mode = (CorridorMode)Enum.Parse(typeof(CorridorMode), val, true); return true;
                case "baseline": s.CurrentAlignmentId = Resolve(s.Database, val); if (s.CurrentAlignmentId.IsNull) throw new ArgumentException("No alignment \"" + val + "\" in the drawing."); return true;
                case "subassemblyoffset": s.CurrentSubassemblyOffset = double.Parse(val, inv); return true;
            }
            var target = logical.FirstOrDefault(t => string.Equals(t.Item1, key, StringComparison.OrdinalIgnoreCase));
            // A target names an object of the drawing; a value that names none goes to the input of that name.
            var id = target == null ? ObjectId.Null : Resolve(s.Database, val);
            if (target != null && (!id.IsNull || !(s.ParamsLong.Contains(key) || s.ParamsDouble.Contains(key) || s.ParamsBool.Contains(key) || s.ParamsString.Contains(key))))
            {
                if (id.IsNull) throw new ArgumentException("No object \"" + val + "\" in the drawing.");
                switch (target.Item2)
                {
                    case ParamLogicalNameType.Alignment: s.ParamsAlignment.Add(target.Item1, id); break;
                    case ParamLogicalNameType.Surface: s.ParamsSurface.Add(target.Item1, id); break;
                    case ParamLogicalNameType.Profile: s.ParamsProfile.Add(target.Item1, id); break;
                    default: s.ParamsOffsetTarget.Add(target.Item1, new WidthOffsetTarget(id)); break;
                }
                return true;
            }
            if (s.ParamsLong.Contains(key)) { s.ParamsLong.Add(key, int.Parse(val, inv)); return true; }
            if (s.ParamsDouble.Contains(key)) { s.ParamsDouble.Add(key, double.Parse(val, inv)); return true; }
            if (s.ParamsBool.Contains(key)) { s.ParamsBool.Add(key, bool.Parse(val)); return true; }
            if (s.ParamsString.Contains(key)) { s.ParamsString.Add(key, val); return true; }
            if (int.TryParse(val, NumberStyles.Integer, inv, out var i)) s.ParamsLong.Add(key, i);
            else if (double.TryParse(val, NumberStyles.Float, inv, out var d)) s.ParamsDouble.Add(key, d);
            else s.ParamsString.Add(key, val);
            return false;
        }

        static string F(double v) => v.ToString("0.000", inv);

        /// <summary>Points (offset and elevation from the attachment point, then absolute in the section), links and
        /// shapes, and the output parameters.</summary>
        public static void Print(CorridorState s)
        {
            Say("Points: " + s.Points.Count);
            foreach (var p in s.Points)
                Say("  P" + p.Index + " [" + p.Codes + "] offset " + F(p.Offset) + " elevation " + F(p.Elevation) +
                    " (section " + F(s.CurrentOffset + p.Offset) + ", " + F(s.CurrentElevation + p.Elevation) + ")");
            Say("Links: " + s.Links.Count);
            foreach (var l in s.Links)
                Say("  L" + l.Index + " [" + l.Codes + "] " + string.Join("-", l.Points.Select(p => "P" + p.Index)));
            Say("Shapes: " + s.Shapes.Count);
            foreach (var sh in s.Shapes)
                Say("  S" + sh.Index + " [" + sh.Codes + "] " + string.Join(",", sh.Links.Where(l => l != null).Select(l => "L" + l.Index)));
            var outs = s.ParamsLong.Cast<ParamBase>().Concat(s.ParamsDouble).Concat(s.ParamsString).Concat(s.ParamsBool).Where(p => p.Access == ParamAccessType.Output).ToList();
            if (outs.Count > 0) Say("Outputs: " + string.Join("; ", outs.Select(p => p.Key + "=" + (p.ValueObject is double d ? F(d) : p.ValueObject))));
        }
    }
}
