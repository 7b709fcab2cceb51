#!/usr/bin/env python3
"""Checks that every Crystal Reports type and member the project's code (002/007/008) uses
exists in the stand-ins under stubs/ (run from the repo root: python3 stubs/check_crystal.py). Walks member chains from typed roots (m_Report,
variables declared with a Crystal type, CType/DirectCast to one, With blocks)."""
import re, os, sys, collections
ROOT = sys.argv[1] if len(sys.argv) > 1 else '.'
STUBS = [os.path.join(ROOT, 'stubs', d) for d in ('CrystalDecisions.Shared', 'CrystalDecisions.CrystalReports.Engine')]
CALLERS = [os.path.join(ROOT, d) for d in ('002_BrivoTo', '007_SolrozaBankingCBSCBSProc', '008_SolrozaBankingCBSCBSData')]

# ---- model from the stub sources
model = {}        # type -> {member_lower: (kind, return type)}
enums = {}
for d in STUBS:
    for f in os.listdir(d):
        if not f.endswith('.vb'): continue
        cur = None; curenum = None
        for line in open(os.path.join(d, f)):
            s = line.strip()
            m = re.match(r'Public\s+(?:MustInherit\s+)?Class\s+(\w+)', s)
            if m: cur = m.group(1); model[cur] = {}; continue
            m = re.match(r'Inherits\s+(\w+)', s)
            if m and cur: model[cur].update(model.get(m.group(1), {})); continue
            m = re.match(r'Public\s+Enum\s+(\w+)', s)
            if m: curenum = m.group(1); enums[curenum] = set(); continue
            if s.startswith('End Enum'): curenum = None; continue
            if curenum and re.match(r'^\w+', s): enums[curenum].add(re.match(r'\w+', s).group(0).lower()); continue
            m = re.match(r'(?:Default\s+)?Public\s+(?:(?:ReadOnly|Overrides|MustOverride|Overridable)\s+)*(Property|Function|Sub)\s+(\w+)(?:\([^)]*\))?(?:\s+As\s+([\w.]+(?:\(Of \w+\))?))?', s)
            if m and cur:
                model[cur][m.group(2).lower()] = (m.group(1), m.group(3))
model['clsCallReport'] = {'m_report': ('Field', 'ReportDocument'), 'mbytereporttype': ('Field', 'Byte'), 'getreport': ('Function', 'Boolean')}

def members(t):
    m = re.match(r'ReportItems\(Of (\w+)\)', t or '')
    if m: return {'item': ('Property', m.group(1)), 'count': ('Property', 'Integer')}, m.group(1)
    return model.get(t), None

# ---- callers
P = r'\((?:[^()"]|"[^"]*"|\((?:[^()"]|"[^"]*"|\((?:[^()"]|"[^"]*"|\([^()]*\))*\))*\))*\)'
step = re.compile(r'\s*\.\s*(\w+)\s*(' + P + r')?')
crtypes = '|'.join(sorted([k for k in model if k != 'clsCallReport'] + ['clsCallReport'], key=len, reverse=True))
missing = collections.Counter(); where = {}; used = collections.Counter(); typeuse = collections.Counter()

def walk(text, pos, t, fname):
    while True:
        m = step.match(text, pos)
        if not m: return t
        mem, tele = members(t)
        if mem is None: return None
        name = m.group(1).lower()
        if name not in mem:
            if t == 'clsCallReport': return None   # members inherited from clsCommon/DataCommon
            missing[(t, m.group(1))] += 1; where.setdefault((t, m.group(1)), fname); return None
        used[(t, name)] += 1
        kind, rt = mem[name]
        if m.group(2) and m.group(2).replace(' ', '') != '()' and kind == 'Property' and rt and members(rt)[1]:
            used[(rt, 'item')] += 1; rt = members(rt)[1]
        t = rt; pos = m.end()

def resolve(expr, vars_, fname):
    expr = expr.strip()
    m = re.match(r'(\w+)', expr)
    if not m: return None
    first = m.group(1).lower()
    if first in vars_: return walk(expr, m.end(), vars_[first], fname)
    if first == 'm_report': return walk(expr, m.end(), 'ReportDocument', fname)
    return None

for d in CALLERS:
    for dp, dn, fn in os.walk(d):
        for f in fn:
            if not f.lower().endswith('.vb'): continue
            p = os.path.join(dp, f)
            raw = open(p, encoding='utf-8', errors='replace').read()
            if not re.search(r'crystaldecisions|clscallreport|m_report', raw, re.I): continue
            t = re.sub(r'"[^"\n]*"', '"s"', raw)
            t = re.sub(r"'[^\n]*", '', t)
            t = re.sub(r'\s_\s*\n', ' ', t)
            for m in re.finditer(r'\b(?:Imports\s+(?:\w+\s*=\s*)?)?CrystalDecisions\.(?:CrystalReports\.Engine|Shared)\.(\w+)(?:\.(\w+))?', t, re.I):
                n = m.group(1)
                if n in model or n in enums:
                    typeuse[n] += 1
                    if n in enums and m.group(2) and m.group(2).lower() not in enums[n]: missing[(n, m.group(2))] += 1; where.setdefault((n, m.group(2)), p)
                elif n not in ('Engine',): missing[('CrystalDecisions', n)] += 1; where.setdefault(('CrystalDecisions', n), p)
            for en, vals in enums.items():
                for m in re.finditer(r'(?<![\w.])' + en + r'\.(\w+)', t):
                    typeuse[en] += 1
                    if m.group(1).lower() not in vals: missing[(en, m.group(1))] += 1; where.setdefault((en, m.group(1)), p)
            vars_ = {}
            for m in re.finditer(r'\b(\w+)\s+As\s+(?:New\s+)?(?:[\w.]*\.)?(' + crtypes + r')\b(?!\s*\.)', t, re.I):
                ty = next(k for k in model if k.lower() == m.group(2).lower())
                vars_[m.group(1).lower()] = ty; typeuse[ty] += 1
            # roots: variables and m_Report
            for m in re.finditer(r'(?<![\w.])(\w+)(?=\s*\.)', t):
                n = m.group(1).lower()
                if n in vars_: walk(t, m.end(), vars_[n], p)
            for m in re.finditer(r'(?<=\.)m_Report\b', t, re.I):
                walk(t, m.end(), 'ReportDocument', p)
            for m in re.finditer(r'\b(?:CType|DirectCast|TryCast)\s*\(', t, re.I):
                a = re.match(P, t[m.end() - 1:])
                if not a: continue
                inner = a.group(0)[1:-1]
                tm = re.search(r',\s*(?:[\w.]*\.)?(\w+)\s*$', inner)
                if tm and tm.group(1).lower() in [k.lower() for k in model]:
                    ty = next(k for k in model if k.lower() == tm.group(1).lower()); typeuse[ty] += 1
                    walk(t, m.end() - 1 + len(a.group(0)), ty, p)
            # With blocks
            stack = []
            for line in t.split('\n'):
                s = line.strip()
                w = re.match(r'With\s+(.+)$', s, re.I)
                if w:
                    e = w.group(1)
                    ty = None
                    if e.startswith('.') and stack and stack[-1]: ty = walk(e, 0, stack[-1], p)
                    else: ty = resolve(e, vars_, p)
                    stack.append(ty); continue
                if re.match(r'End\s+With\b', s, re.I):
                    if stack: stack.pop()
                    continue
                if stack and stack[-1]:
                    for mm in re.finditer(r'(?<![\w)\]"])(?=\.\w)', s):
                        walk(s, mm.start(), stack[-1], p)

print('Types used:', dict(typeuse))
print('Members used (type.member: count):')
for (ty, mem), c in sorted(used.items()): print('  %s.%s: %d' % (ty, mem, c))
if missing:
    print('MISSING in stubs:')
    for k, c in missing.most_common(): print('  %s.%s: %d  (e.g. %s)' % (k[0], k[1], c, where[k]))
    sys.exit(1)
print('All used Crystal types and members exist in stubs/.')
