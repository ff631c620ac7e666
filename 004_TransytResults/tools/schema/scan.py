"""Reads the data-model classes: for each, the element name it takes from its parent's schema,
and the children its constructor builds (leaves by name, sections by type, lists by item type)."""
import os, re, collections

ROOT = os.path.join(os.path.dirname(os.path.abspath(__file__)), '..', '..', 'src')

CLASS_RE = re.compile(r'^\s*(?:(?:public|friend|private|protected|partial|mustinherit|notinheritable|shadows)\s+)*class\s+(\w+)', re.I)
NS_RE = re.compile(r'^\s*namespace\s+([\w.]+)', re.I)
END_NS_RE = re.compile(r'^\s*end\s+namespace', re.I)
END_CLASS_RE = re.compile(r'^\s*end\s+class', re.I)
SUB_NEW_RE = re.compile(r'^\s*(?:(?:public|friend|private|protected)\s+)*sub\s+new\s*\((.*)\)\s*$', re.I)
END_SUB_RE = re.compile(r'^\s*end\s+sub', re.I)


class Cls:
    def __init__(self, ns, name, path):
        self.ns = ns
        self.name = name
        self.full = (ns + '.' if ns else '') + name
        self.path = path
        self.ctors = []      # (params, body)
        self.lines = []

    def __repr__(self):
        return self.full


def join_continuations(text):
    text = re.sub(r'[ \t]_[ \t]*\r?\n', ' ', text)
    return text


def load_classes():
    classes = []
    for dp, dn, fn in os.walk(ROOT):
        if '/obj' in dp or '/bin' in dp:
            continue
        for f in fn:
            if not f.endswith('.vb'):
                continue
            p = os.path.join(dp, f)
            text = join_continuations(open(p, encoding='utf-8-sig', errors='replace').read())
            nsstack = []
            stack = []
            cur_sub = None
            raw_lines = text.split('\n')
            merged = []
            i = 0
            while i < len(raw_lines):
                line = raw_lines[i]
                if re.match(r'^\s*(?:(?:public|friend|private|protected)\s+)*sub\s+new\s*\(', line, re.I):
                    while line.count('(') > line.count(')') and i + 1 < len(raw_lines):
                        i += 1
                        line = line.rstrip() + ' ' + raw_lines[i].strip()
                merged.append(line)
                i += 1
            for line in merged:
                code = line.split("'")[0] if not line.lstrip().startswith("'") else ''
                m = NS_RE.match(code)
                if m:
                    nsstack.append(m.group(1))
                    continue
                if END_NS_RE.match(code):
                    if nsstack:
                        nsstack.pop()
                    continue
                m = CLASS_RE.match(code)
                if m and not re.match(r'^\s*end\s', code, re.I):
                    outer = stack[-1].full if stack else '.'.join(nsstack)
                    c = Cls(outer, m.group(1), os.path.relpath(p, ROOT))
                    classes.append(c)
                    stack.append(c)
                    continue
                if END_CLASS_RE.match(code):
                    if stack:
                        stack.pop()
                    continue
                if stack:
                    stack[-1].lines.append(code)
                    m = SUB_NEW_RE.match(code)
                    if m:
                        cur_sub = (m.group(1), [])
                        stack[-1].ctors.append(cur_sub)
                        continue
                    if cur_sub is not None:
                        if END_SUB_RE.match(code):
                            cur_sub = None
                        else:
                            cur_sub[1].append(code)
    return classes


ELEM_RE = re.compile(r'Schema\s*\.\s*Children(?:\.Item)?\s*\(\s*"([^"]+)"\s*\)', re.I)
NEW_RE = re.compile(r'New\s+([\w.]+)\s*(\(\s*Of\s+[\w.]+\s*\))?\s*\(\s*(?:DirectCast\(\s*Me\s*,\s*[\w.]+\s*\)|CType\(\s*Me\s*,\s*[\w.]+\s*\)|Me)\s*,\s*("([^"]+)"|[Ss]et[Dd]efaults?\w*|True|False)\s*\)', re.I)


def analyse(classes):
    """For each class with a (parent, SetDefaults) constructor: element name and children."""
    info = {}
    for c in classes:
        best = None
        for params, body in c.ctors:
            ps = [p.strip() for p in params.split(',') if p.strip()]
            if len(ps) != 2:
                continue
            if not re.search(r'\bAs\s+Boolean\b', ps[1], re.I):
                continue
            best = (ps, body)
            break
        if best is None:
            continue
        ps, body = best
        text = ' '.join(body)
        elem = None
        m = ELEM_RE.search(text)
        if m:
            elem = m.group(1)
        else:
            m = re.search(r'Schema\s*\.\s*Children(?:\.Item)?\s*\(\s*(\w+)\s*\)', text)
            if m:
                cm = re.search(r'Const\s+%s\s+As\s+String\s*=\s*"([^"]+)"' % m.group(1), '\n'.join(c.lines), re.I)
                if cm:
                    elem = cm.group(1)
        children = []
        for m in NEW_RE.finditer(text):
            typ, of, arg, name = m.group(1), m.group(2), m.group(3), m.group(4)
            if of:
                item = re.sub(r'\(\s*Of\s+([\w.]+)\s*\)', r'\1', of)
                children.append(('list', typ, item, name))
            elif name is not None:
                children.append(('leaf', typ, None, name))
            else:
                children.append(('node', typ, None, None))
        ptype = re.search(r'\bAs\s+([\w.]+)', ps[0], re.I)
        info[c.full] = dict(cls=c, elem=elem, children=children, parent=ptype.group(1) if ptype else None)
    return info


def attributes_of(c):
    """Names this class reads from attributes (SelectSingleNode("@X") or "@X" leaf names)."""
    text = '\n'.join(c.lines)
    return set(re.findall(r'"@(\w+)"', text))


def resolver(classes):
    by_simple = collections.defaultdict(list)
    for c in classes:
        by_simple[c.name.lower()].append(c)
    imports_cache = {}

    def imports_of(c):
        if c.path not in imports_cache:
            text = open(os.path.join(ROOT, c.path), encoding='utf-8-sig', errors='replace').read()
            imports_cache[c.path] = re.findall(r'^\s*Imports\s+([\w.]+)\s*$', text, re.M | re.I)
        return imports_cache[c.path]

    def resolve(name, ctx, prefer=None):
        name = re.sub(r'^Global\.', '', name)
        simple = name.split('.')[-1].lower()
        cands = by_simple.get(simple, [])
        if '.' in name:
            suffix = '.' + name.lower()
            q = [c for c in cands if ('.' + c.full.lower()).endswith(suffix)]
            if q:
                cands = q
        if prefer:
            p = [c for c in cands if prefer(c)]
            if p:
                cands = p
        if len(cands) <= 1:
            return cands[0] if cands else None
        # containing namespaces of the context, innermost first
        parts = ctx.ns.split('.') if ctx.ns else []
        for i in range(len(parts), -1, -1):
            pre = '.'.join(parts[:i])
            q = [c for c in cands if c.ns == pre]
            if q:
                return q[0]
        imps = imports_of(ctx) + ['Core']
        q = [c for c in cands if c.ns in imps]
        if q:
            return q[0]
        return cands[0]
    return resolve
