/*
 * Walks a syntax tree recursively to bind each name to its definition and to record, for every
 * frame, which definitions from enclosing frames it uses. Each frame gets a nesting level one
 * above its enclosing frame and its own copy of the name table, extended with the frame's
 * definitions. Names resolved to a definition from a lower level are added to the current frame's
 * outer-use list. After a nested frame is done, the outer uses it still needs pass up to its
 * parent. Unknown names are reported through where.Error.
 */
namespace Annotater {
	using System;
	using where = Where.Location;
	using SE = Syntax.SynExpr;
	using SN = Syntax.SynName;
	using SD = Syntax.SynDef;
	using SF = Syntax.SynFrame;
	using SDo = Syntax.SynDo;
	using STe = Syntax.SynTuple;
	using SC = Syntax.SynCatch;
	using SCCE = Syntax.SynCCallWithEH;
	using SBIC = Syntax.SynBuiltInCall;
	using SHP = Syntax.SynHistoryPop;
	using SCC = Syntax.SynCCall;
	using SFnC = Syntax.SynFnCall;
	using SFu = Syntax.SynFunction;
	using SCo = Syntax.SynCont;
	using SNR = Syntax.SynNotReturned;
	using SAC = Syntax.SynAddToComplex;
	using SEH = Syntax.SynExceptionHandler;
	using SS = Syntax.SynSelf;
	using SyF = Syntax.SynField;
	using ST = Syntax.SyntacticToken;
	using NameDefinition = Syntax.NameDefinition;
	using System.Collections;
	using SynFrame = Syntax.SynFrame;

	public class AnnotaterInfo {
		public AnnotaterInfo() {
		}

		/// <summary>
		/// Starts annotation from a new top-level frame with no definitions and an empty name
		/// table.
		/// </summary>
		public static void Annotatize(ST t) {
			SynFrame f = new SynFrame(new ArrayList(), null, null, new where());

			Annotate(t, f, new Hashtable());
		}

		/// <summary>
		/// Dispatches on the node's type, recursing into child expressions with the same frame and
		/// table, except for frames, names and self nodes, which carry the binding logic.
		/// </summary>
		public static void Annotate(ST t, SynFrame frame, Hashtable env) {
			if (t is SD) {
				SD d = (SD)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SDo) {
				SDo d = (SDo)t;
				foreach (ST expr in d.Exprs) {
					Annotate(expr, frame, env);
				}
			} else if (t is STe) {
				STe d = (STe)t;
				foreach (ST expr in d.Exprs) {
					Annotate(expr, frame, env);
				}
			} else if (t is SC) {
				SC d = (SC)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SBIC) {
				SBIC d = (SBIC)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SF){
				SF f = (SF)t;

				// A nested frame's level is always one more than its enclosing frame's level.
				f.FrameLevel = frame.FrameLevel + 1;
				if (f.FrameLevel >= 0) {
					f.Parent = frame;
				}
				// The table is copied so this frame's definitions shadow outer ones only inside
				// the frame and are gone once the frame is left.
				Hashtable inner_env = (Hashtable)env.Clone();

				// All definitions are entered before any body is annotated, so a definition can
				// refer to one that comes later in the same frame.
				foreach (SD d in f.FrameDefs) {
					inner_env[d.NameInfo.Name] = d.NameInfo;
					d.NameInfo.DefiningFrame = f;
				}

				f.UsedOuterDefs = new ArrayList();

				foreach (SD d in f.FrameDefs) {
					Annotate(d, f, inner_env);
				}
				Annotate(f.Expr, f, inner_env);
				if (f.AtEnd != null)
					Annotate(f.AtEnd, f, inner_env);       

				// Outer uses of the nested frame that are defined below the current frame's level
				// are merged into the current frame's list; those defined in the current frame
				// itself stop here.
				foreach (NameDefinition d in f.UsedOuterDefs) {
					if (d.DefiningFrame.FrameLevel < frame.FrameLevel) {
						int i = 0;

						// The list stays sorted by name with no repeated names: inserting "b" into
						// ["a","c"] stops at index 1 and gives ["a","b","c"], while inserting "c"
						// stops on the equal name and adds nothing.
						for ( ;
							 i < frame.UsedOuterDefs.Count &&
							 d.Name.CompareTo(
											  ((NameDefinition)frame.UsedOuterDefs[i]).Name) >
							 0;
							 i++)
							;
						if (i >= frame.UsedOuterDefs.Count) {
							frame.UsedOuterDefs.Add(d);
						} else if (d.Name.CompareTo(
										   ((NameDefinition)frame.UsedOuterDefs[i]).Name) <
								   0) {
							frame.UsedOuterDefs.Insert(i, d);
						}
					}
				}

				// Builds a sorted list of the distinct levels of the frames that define the outer
				// uses, e.g. uses defined at levels 2, 0, 2 give [0, 2].
				f.UsedOuterFrames = new ArrayList();
				foreach (NameDefinition d in f.UsedOuterDefs) {

					int i = 0;

					for ( ;
						 i < f.UsedOuterFrames.Count &&
						 d.DefiningFrame.FrameLevel >
						 (int)f.UsedOuterFrames[i];
						 i++)
						;
					if (i >= f.UsedOuterFrames.Count) {
						f.UsedOuterFrames.Add(d.DefiningFrame.FrameLevel);
					} else if (d.DefiningFrame.FrameLevel <
							   (int)f.UsedOuterFrames[i]) {
						f.UsedOuterFrames.Insert(i, d.DefiningFrame.FrameLevel);
					}
				}
			} else if (t is SCC) {
				SCC c = (SCC)t;
				Annotate(c.Expr1, frame, env);
				Annotate(c.Expr2, frame, env);
				Annotate(c.Expr3, frame, env);
			} else if (t is SCCE) {
				SCCE c = (SCCE)t;
				Annotate(c.Expr, frame, env);
			} else if (t is SHP) {
				SHP h = (SHP)t;
				Annotate(h.Expr, frame, env);
			} else if (t is SFnC) {
				SFnC d = (SFnC)t;
				Annotate(d.Expr1, frame, env);
				Annotate(d.Expr2, frame, env);
				if (d.Expr3 != null)
					Annotate(d.Expr3, frame, env);
			} else if (t is SFu) {
				SFu d = (SFu)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SCo) {
				SCo d = (SCo)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SyF) {
				SyF d = (SyF)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SEH) {
				SEH d = (SEH)t;

				if (d.Expr != null)
					Annotate(d.Expr, frame, env);
			} else if (t is SNR) {
				SNR d = (SNR)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SAC) {
				SAC d = (SAC)t;
				Annotate(d.Expr, frame, env);
			} else if (t is SN) {
				SN n = (SN)t;
				string s = n.NameInfo.Name;
				// A found name takes over the shared definition object, so later changes to that
				// definition are seen through every use.
				if (env.ContainsKey(s)) {
					NameDefinition d = (NameDefinition)env[s];
					n.NameInfo = d;
					// Only definitions from enclosing frames count as outer uses, kept sorted and
					// unique by name as above.
					if (d.DefiningFrame.FrameLevel < frame.FrameLevel) {
						int i = 0;
						for ( ;
							 i < frame.UsedOuterDefs.Count &&
							 d.Name.CompareTo(
											  ((NameDefinition)frame.UsedOuterDefs[i]).Name) >
							 0;
							 i++)
							;
						if (i >= frame.UsedOuterDefs.Count) {
							frame.UsedOuterDefs.Add(d);
						} else if (d.Name.CompareTo(
										   ((NameDefinition)frame.UsedOuterDefs[i]).Name) <
								   0) {
							frame.UsedOuterDefs.Insert(i, d);
						}
					}
				} else {
					where.Error("Unannotatable name: \"" + s + "\"", t.Where);
				}
			} else if (t is SS) {
				SS s = (SS)t;

				// A self node records the frame it appears in.
				s.UsingFrame = frame;
			}
		}
	}
}
