// Stand-in for the native text engine's fuzzy regular expressions (TextEngine::Rexp0 and its iterator): a pattern is
// parsed into a state machine and matched against a text with up to a given number of errors (a character replaced,
// left out or added), reporting each match's range, errors, group captures and the text corrected to the pattern.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace TextEngine
{
	/// <summary>One match: [Beg, End) with Err errors, the corrected text, and per group its captures (begin, end, correction).</summary>
	public sealed class RxMatch
	{
		public int Beg, End, Err;
		public string Corr = "";
		public List<List<Tuple<int, int, string>>> Groups = new List<List<Tuple<int, int, string>>>();
	}

	/// <summary>Match settings: case, word or input bounds, error limits, text window.</summary>
	public sealed class RxPar
	{
		public bool NoCase, WordStart, WordEnd, InputStart, InputEnd, WithinLine, SkipSpace, All;
		/// <summary>Errors allowed in hundredths (100 = one error); below 0 unlimited.</summary>
		public int MaxGlb;
		/// <summary>Errors allowed in percent of the match length; 0 = no such limit.</summary>
		public int Percent;
		public int TxtBeg, TxtEnd = -1;
		public string SkipChars = "";
		/// <summary>Replacements (TxtPar): a text character (the first) may stand for any of the others, error-free.</summary>
		public List<string> Repl = new List<string>();
		/// <summary>The character of a replacement for text character ch that the pattern state accepts, else null.</summary>
		public char? Replace(char ch, Func<char, bool> pred)
		{
			foreach (string r in Repl)
				if (r.Length > 1 && (NoCase ? char.ToLowerInvariant(r[0]) == char.ToLowerInvariant(ch) : r[0] == ch))
					foreach (char c in r.Substring(1)) if (pred(c)) return c;
			return null;
		}

		public int Limit(int len)
		{
			int lim = MaxGlb < 0 ? int.MaxValue : MaxGlb / 100;
			if (Percent > 0) lim = MaxGlb == 0 ? len * Percent / 100 : Math.Min(lim, len * Percent / 100);
			return lim;
		}
	}

	public sealed class FuzzyRegex
	{
		private enum K { Char, Eps, Open, Close, Assert, Final }
		private sealed class St { public K Kind; public Func<char, bool> Pred; public char? Lit; public int Arg; public int Out = -1, Out2 = -1; }
		private abstract class Node { }
		private sealed class NChar : Node { public Func<char, bool> Pred; public char? Lit; }
		private sealed class NSeq : Node { public List<Node> Items = new List<Node>(); }
		private sealed class NAlt : Node { public List<Node> Items = new List<Node>(); }
		private sealed class NRep : Node { public Node Sub; public int Min, Max; }
		private sealed class NGroup : Node { public Node Sub; public int Index; }
		private sealed class NAssert : Node { public char Kind; }

		private readonly List<St> _st = new List<St>();
		private int _start;
		public readonly List<string> GroupNames = new List<string> { "" };
		public readonly string Pattern;
		public readonly bool NoCase;
		private string _p;
		private int _i;

		public FuzzyRegex(string pattern, bool bNoCase)
		{
			Pattern = pattern ?? "";
			NoCase = bNoCase;
			_p = Pattern; _i = 0;
			Node n = ParseAlt();
			if (_i < _p.Length) throw new ArgumentException("unexpected '" + _p[_i] + "' at " + _i + " in regular expression " + _p);
			int fin = Add(new St { Kind = K.Final });
			_start = Build(new NGroup { Sub = n, Index = 0 }, fin);
		}

		public int GroupCount { get { return GroupNames.Count; } }

		/// <summary>Null when the pattern is well formed, else the reason.</summary>
		public static string Check(string pattern)
		{
			try { new FuzzyRegex(pattern, false); return null; }
			catch (ArgumentException e) { return e.Message; }
		}

		// ---------------- parsing ----------------
		private Node ParseAlt()
		{
			var alt = new NAlt();
			alt.Items.Add(ParseSeq());
			while (_i < _p.Length && _p[_i] == '|') { _i++; alt.Items.Add(ParseSeq()); }
			return alt.Items.Count == 1 ? alt.Items[0] : alt;
		}
		private Node ParseSeq()
		{
			var seq = new NSeq();
			while (_i < _p.Length && _p[_i] != '|' && _p[_i] != ')')
			{
				Node a = ParseAtom();
				if (a == null) continue;
				while (_i < _p.Length && "*+?{".IndexOf(_p[_i]) >= 0)
				{
					int min, max;
					char q = _p[_i];
					if (q == '{')
					{
						int close = _p.IndexOf('}', _i);
						if (close < 0) break;
						string[] a2 = _p.Substring(_i + 1, close - _i - 1).Split(',');
						if (!int.TryParse(a2[0], out min)) break;
						max = a2.Length == 1 ? min : a2[1].Trim().Length == 0 ? -1 : int.Parse(a2[1], CultureInfo.InvariantCulture);
						_i = close + 1;
					}
					else { _i++; min = q == '+' ? 1 : 0; max = q == '?' ? 1 : -1; }
					if (_i < _p.Length && (_p[_i] == '?' || _p[_i] == '+')) _i++; // lazy/possessive: same language
					a = new NRep { Sub = a, Min = min, Max = max };
				}
				seq.Items.Add(a);
			}
			return seq;
		}
		private Node ParseAtom()
		{
			char c = _p[_i++];
			switch (c)
			{
				case '(':
					{
						int idx = -1;
						if (_i < _p.Length && _p[_i] == '?')
						{
							_i++;
							if (_p[_i] == ':') _i++;
							else if (_p[_i] == '<' || _p[_i] == '\'' || _p[_i] == 'P')
							{
								if (_p[_i] == 'P') _i++;
								char end = _p[_i] == '\'' ? '\'' : '>';
								int e = _p.IndexOf(end, _i + 1);
								if (e < 0) throw new ArgumentException("unterminated group name in regular expression " + _p);
								GroupNames.Add(_p.Substring(_i + 1, e - _i - 1)); idx = GroupNames.Count - 1; _i = e + 1;
							}
							else if (_p[_i] == '=' || _p[_i] == '!') throw new ArgumentException("look-around is not supported: " + _p);
							else { int e = _p.IndexOf(')', _i); _i = e + 1; return null; } // inline options
						}
						else { GroupNames.Add(""); idx = GroupNames.Count - 1; }
						Node sub = ParseAlt();
						if (_i >= _p.Length || _p[_i] != ')') throw new ArgumentException("missing ')' in regular expression " + _p);
						_i++;
						return idx < 0 ? sub : new NGroup { Sub = sub, Index = idx };
					}
				case ')': throw new ArgumentException("unbalanced ')' in regular expression " + _p);
				case '[': return ParseClass();
				case '.': return new NChar { Pred = ch => ch != '\n' && ch != '\f' };
				case '^': case '$': return new NAssert { Kind = c };
				case '\\': return ParseEscape(false) as Node;
				case '*': case '+': case '?': throw new ArgumentException("quantifier without operand in regular expression " + _p);
				default: return Lit(c);
			}
		}
		private NChar Lit(char c)
		{
			if (NoCase) { char l = char.ToLowerInvariant(c); return new NChar { Lit = c, Pred = ch => char.ToLowerInvariant(ch) == l }; }
			return new NChar { Lit = c, Pred = ch => ch == c };
		}
		private object ParseEscape(bool bInClass)
		{
			if (_i >= _p.Length) throw new ArgumentException("trailing '\\' in regular expression " + _p);
			char c = _p[_i++];
			switch (c)
			{
				case 'd': return new NChar { Pred = char.IsDigit };
				case 'D': return new NChar { Pred = ch => !char.IsDigit(ch) };
				case 'w': return new NChar { Pred = ch => char.IsLetterOrDigit(ch) || ch == '_' };
				case 'W': return new NChar { Pred = ch => !(char.IsLetterOrDigit(ch) || ch == '_') };
				case 's': return new NChar { Pred = char.IsWhiteSpace };
				case 'S': return new NChar { Pred = ch => !char.IsWhiteSpace(ch) };
				case 'b': if (!bInClass) return new NAssert { Kind = 'b' }; return Lit('\b');
				case 'B': return new NAssert { Kind = 'B' };
				case 't': return Lit('\t');
				case 'n': return Lit('\n');
				case 'r': return Lit('\r');
				case 'f': return Lit('\f');
				case 'u': { char u = (char)int.Parse(_p.Substring(_i, 4), NumberStyles.HexNumber); _i += 4; return Lit(u); }
				case 'x': { char u = (char)int.Parse(_p.Substring(_i, 2), NumberStyles.HexNumber); _i += 2; return Lit(u); }
				default: return Lit(c);
			}
		}
		private Node ParseClass()
		{
			bool neg = _i < _p.Length && _p[_i] == '^';
			if (neg) _i++;
			var preds = new List<Func<char, bool>>();
			bool first = true;
			while (_i < _p.Length && (_p[_i] != ']' || first))
			{
				first = false;
				Func<char, bool> pr;
				char lo;
				if (_p[_i] == '\\') { _i++; var n = (NChar)ParseEscape(true); if (n.Lit == null) { preds.Add(n.Pred); continue; } lo = n.Lit.Value; }
				else lo = _p[_i++];
				if (_i + 1 < _p.Length && _p[_i] == '-' && _p[_i + 1] != ']')
				{
					_i++;
					char hi = _p[_i] == '\\' ? ((NChar)ParseEscape(true)).Lit ?? '\0' : _p[_i];
					if (_p[_i - 1] != '\\' || hi == '\0') _i++;
					char l = lo, h = hi;
					pr = NoCase ? (Func<char, bool>)(ch => (ch >= l && ch <= h) || (char.ToLowerInvariant(ch) >= l && char.ToLowerInvariant(ch) <= h) || (char.ToUpperInvariant(ch) >= l && char.ToUpperInvariant(ch) <= h)) : ch => ch >= l && ch <= h;
				}
				else { char l = lo; pr = NoCase ? (Func<char, bool>)(ch => char.ToLowerInvariant(ch) == char.ToLowerInvariant(l)) : ch => ch == l; }
				preds.Add(pr);
			}
			if (_i >= _p.Length) throw new ArgumentException("missing ']' in regular expression " + _p);
			_i++;
			Func<char, bool>[] ps = preds.ToArray();
			return new NChar { Pred = neg ? (Func<char, bool>)(ch => !ps.Any(f => f(ch)) && ch != '\f') : ch => ps.Any(f => f(ch)) };
		}

		// ---------------- state machine ----------------
		private int Add(St s) { _st.Add(s); return _st.Count - 1; }
		/// <summary>Builds the states for n so that they lead to next; returns the entry state.</summary>
		private int Build(Node n, int next)
		{
			switch (n)
			{
				case NChar c: return Add(new St { Kind = K.Char, Pred = c.Pred, Lit = c.Lit, Out = next });
				case NAssert a: return Add(new St { Kind = K.Assert, Arg = a.Kind, Out = next });
				case NSeq s:
					for (int i = s.Items.Count - 1; i >= 0; i--) next = Build(s.Items[i], next);
					return next;
				case NAlt a:
					{
						int entry = Build(a.Items[a.Items.Count - 1], next);
						for (int i = a.Items.Count - 2; i >= 0; i--) entry = Add(new St { Kind = K.Eps, Out = Build(a.Items[i], next), Out2 = entry });
						return entry;
					}
				case NGroup g:
					{
						int close = Add(new St { Kind = K.Close, Arg = g.Index, Out = next });
						return Add(new St { Kind = K.Open, Arg = g.Index, Out = Build(g.Sub, close) });
					}
				case NRep r:
					{
						int entry = next;
						if (r.Max < 0)
						{
							int loop = Add(new St { Kind = K.Eps });
							_st[loop].Out = Build(r.Sub, loop);
							_st[loop].Out2 = next;
							entry = loop;
						}
						else
							for (int i = r.Min; i < r.Max; i++) entry = Add(new St { Kind = K.Eps, Out = Build(r.Sub, entry), Out2 = next });
						for (int i = 0; i < r.Min; i++) entry = Build(r.Sub, entry);
						return entry;
					}
			}
			throw new InvalidOperationException();
		}

		// ---------------- matching ----------------
		private const int Inf = int.MaxValue / 4;
		private struct Back { public int Pos, St; public byte Op; public char? Rc; } // Op: 0 start, 1 eps, 2 match, 3 subst, 4 delete (pattern char missing), 5 insert (text char extra), 6 skip; Rc: replacement read

		private static bool IsWord(string t, int i) { return i >= 0 && i < t.Length && (char.IsLetterOrDigit(t[i]) || t[i] == '_'); }
		private bool AssertOk(int kind, string t, int i, RxPar p)
		{
			switch (kind)
			{
				case '^': return i == 0 || t[i - 1] == '\n' || t[i - 1] == '\f';
				case '$': return i == t.Length || t[i] == '\n' || t[i] == '\f';
				case 'b': return IsWord(t, i - 1) != IsWord(t, i);
				default: return IsWord(t, i - 1) == IsWord(t, i);
			}
		}

		/// <summary>All matches in text t (non-overlapping, best first, then in text order).</summary>
		public List<RxMatch> Matches(string t, RxPar p)
		{
			int n = t.Length, S = _st.Count;
			int b0 = Math.Max(0, Math.Min(p.TxtBeg, n)), e0 = p.TxtEnd < 0 ? n : Math.Min(p.TxtEnd, n);
			int maxErr = p.Limit(Math.Max(1, Math.Min(e0 - b0, 4 * _st.Count(s => s.Kind == K.Char) + 4)));
			var cost = new int[n + 1][];
			var origin = new int[n + 1][];
			var back = new Back[n + 1][];
			var cands = new List<int[]>(); // end, origin, cost
			for (int i = b0; i <= e0; i++)
			{
				int[] c = cost[i] = Enumerable.Repeat(Inf, S).ToArray();
				int[] o = origin[i] = new int[S];
				Back[] bk = back[i] = new Back[S];
				if (i > b0)
				{
					char ch = t[i - 1];
					int[] pc = cost[i - 1], po = origin[i - 1];
					bool barrier = ch == '\f' || (p.WithinLine && ch == '\n');
					bool skip = (p.SkipSpace && char.IsWhiteSpace(ch) && ch != '\f') || p.SkipChars.IndexOf(ch) >= 0;
					for (int s = 0; s < S; s++)
					{
						if (pc[s] >= Inf) continue;
						St st = _st[s];
						if (st.Kind == K.Char)
						{
							bool ok = st.Pred(ch);
							char? rc = ok ? null : p.Replace(ch, st.Pred);
							int v = pc[s] + (ok || rc != null ? 0 : 1);
							if (barrier) v = Inf;
							if (v < c[st.Out]) { c[st.Out] = v; o[st.Out] = po[s]; bk[st.Out] = new Back { Pos = i - 1, St = s, Op = (byte)(ok ? 2 : 3), Rc = rc }; }
						}
						// characters added to the match: not before its first (start later instead), not after its end
						if (s != _start && st.Kind != K.Final && po[s] < i - 1 && !barrier)
						{
							int v = pc[s] + (skip ? 0 : 1);
							if (v < c[s]) { c[s] = v; o[s] = po[s]; bk[s] = new Back { Pos = i - 1, St = s, Op = (byte)(skip ? 6 : 5) }; }
						}
					}
				}
				bool canStart = !(p.InputStart && i != b0) && !(p.WordStart && IsWord(t, i - 1) && IsWord(t, i));
				if (canStart && 0 < c[_start]) { c[_start] = 0; o[_start] = i; bk[_start] = new Back { Pos = -1, Op = 0 }; }
				// closure: 0-1 BFS over epsilon, group, assertion (cost 0) and left-out pattern characters (cost 1)
				var dq = new LinkedList<int>();
				for (int s = 0; s < S; s++) if (c[s] < Inf) dq.AddLast(s);
				while (dq.Count > 0)
				{
					int s = dq.First.Value; dq.RemoveFirst();
					St st = _st[s];
					Action<int, int, byte> relax = (to, w, op) =>
					{
						if (to < 0 || c[s] + w >= c[to] || c[s] + w > maxErr) return;
						c[to] = c[s] + w; o[to] = o[s]; bk[to] = new Back { Pos = i, St = s, Op = op };
						if (w == 0) dq.AddFirst(to); else dq.AddLast(to);
					};
					switch (st.Kind)
					{
						case K.Eps: relax(st.Out, 0, 1); relax(st.Out2, 0, 1); break;
						case K.Open: case K.Close: relax(st.Out, 0, 1); break;
						case K.Assert: if (AssertOk(st.Arg, t, i, p)) relax(st.Out, 0, 1); break;
						case K.Char: relax(st.Out, 1, 4); break;
					}
				}
				for (int s = 0; s < S; s++) if (c[s] > maxErr) c[s] = Inf;
				int fin = FinalState;
				bool canEnd = !(p.InputEnd && i != e0) && !(p.WordEnd && IsWord(t, i - 1) && IsWord(t, i));
				if (c[fin] < Inf && canEnd && i > o[fin] && c[fin] <= p.Limit(i - o[fin])) cands.Add(new[] { i, o[fin], c[fin] });
			}
			// best first: fewest errors, then longest, then leftmost; no overlaps
			var taken = new List<int[]>();
			foreach (int[] cd in cands.OrderBy(a => a[2]).ThenByDescending(a => a[0] - a[1]).ThenBy(a => a[1]))
				if (p.All || !taken.Any(x => cd[1] < x[0] && x[1] < cd[0])) taken.Add(cd);
			var res = new List<RxMatch>();
			foreach (int[] cd in taken.OrderBy(a => a[1]).ThenBy(a => a[0]))
				res.Add(Trace(t, back, cd[0], cd[2], cd[1]));
			return res;
		}

		private int FinalState { get { return _st.FindIndex(s => s.Kind == K.Final); } }

		/// <summary>
		/// Where the literal text key occurs in t with errors (as Matches does for its pattern, without skipped characters):
		/// one row of edit distances per text position, the start of each kept along.
		/// </summary>
		public static List<RxMatch> FindLiteral(string key, string t, RxPar p)
		{
			int m = key.Length, n = t.Length;
			int b0 = Math.Max(0, Math.Min(p.TxtBeg, n)), e0 = p.TxtEnd < 0 ? n : Math.Min(p.TxtEnd, n);
			int maxErr = Math.Min(m + 1, p.Limit(Math.Max(1, Math.Min(e0 - b0, 4 * m + 4))));
			string k = p.NoCase ? key.ToLowerInvariant() : key;
			var d = new int[m + 1]; var o = new int[m + 1]; var pd = new int[m + 1]; var po = new int[m + 1];
			var cands = new List<int[]>();
			for (int i = b0; i <= e0; i++)
			{
				bool canStart = !(p.InputStart && i != b0) && !(p.WordStart && IsWord(t, i - 1) && IsWord(t, i));
				d[0] = canStart ? 0 : Inf; o[0] = i;
				char ch = i > b0 ? (p.NoCase ? char.ToLowerInvariant(t[i - 1]) : t[i - 1]) : '\0';
				bool barrier = i > b0 && (ch == '\f' || (p.WithinLine && ch == '\n'));
				for (int j = 1; j <= m; j++)
				{
					int v = Inf, org = 0;
					if (i > b0 && !barrier)
					{
						if (pd[j - 1] < Inf) { v = pd[j - 1] + (k[j - 1] == ch ? 0 : 1); org = po[j - 1]; }
						if (pd[j] < Inf && pd[j] + 1 < v) { v = pd[j] + 1; org = po[j]; }
					}
					if (d[j - 1] < Inf && d[j - 1] + 1 < v) { v = d[j - 1] + 1; org = o[j - 1]; }
					d[j] = v > maxErr ? Inf : v; o[j] = org;
				}
				bool canEnd = !(p.InputEnd && i != e0) && !(p.WordEnd && IsWord(t, i - 1) && IsWord(t, i));
				if (d[m] < Inf && canEnd && i > o[m] && d[m] <= p.Limit(i - o[m])) cands.Add(new[] { i, o[m], d[m] });
				var x = pd; pd = d; d = x; x = po; po = o; o = x;
			}
			var taken = new List<int[]>();
			foreach (int[] cd in cands.OrderBy(a => a[2]).ThenByDescending(a => a[0] - a[1]).ThenBy(a => a[1]))
				if (p.All || !taken.Any(x => cd[1] < x[0] && x[1] < cd[0])) taken.Add(cd);
			return taken.OrderBy(a => a[1]).ThenBy(a => a[0]).Select(cd => new RxMatch
			{
				Beg = cd[1], End = cd[0], Err = cd[2], Corr = key,
				Groups = { new List<Tuple<int, int, string>> { Tuple.Create(cd[1], cd[0], key) } }
			}).ToList();
		}

		private RxMatch Trace(string t, Back[][] back, int end, int err, int beg)
		{
			var m = new RxMatch { Beg = beg, End = end, Err = err };
			for (int g = 0; g < GroupNames.Count; g++) m.Groups.Add(new List<Tuple<int, int, string>>());
			var ops = new List<Tuple<byte, int, int, char?>>(); // op, text pos, state, replacement
			int pos = end, s = FinalState;
			while (true)
			{
				Back b = back[pos][s];
				if (b.Op == 0) break;
				ops.Add(Tuple.Create(b.Op, b.Pos, b.St, b.Rc));
				pos = b.Pos;
				s = b.St;
			}
			ops.Reverse();
			var corr = new StringBuilder();
			var open = new Dictionary<int, Tuple<int, int>>();
			int tp = beg;
			foreach (var op in ops)
			{
				St st = _st[op.Item3];
				switch (op.Item1)
				{
					case 2: corr.Append(t[op.Item2]); tp = op.Item2 + 1; break;
					case 3: corr.Append(op.Item4 ?? st.Lit ?? t[op.Item2]); tp = op.Item2 + 1; break;
					case 4: if (st.Lit != null) corr.Append(st.Lit.Value); break;
					case 5: case 6: tp = op.Item2 + 1; break;
					case 1:
						if (st.Kind == K.Open) open[st.Arg] = Tuple.Create(op.Item2, corr.Length);
						else if (st.Kind == K.Close && open.ContainsKey(st.Arg))
						{
							var o = open[st.Arg];
							m.Groups[st.Arg].Add(Tuple.Create(o.Item1, op.Item2, corr.ToString(o.Item2, corr.Length - o.Item2)));
						}
						break;
				}
			}
			m.Corr = corr.ToString();
			return m;
		}
	}
}
