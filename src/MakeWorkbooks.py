#!/usr/bin/env python3
"""Makes the application's workbooks from their text: MakeWorkbooks.py OUTDIR X/NAME.XLS.csv ... writes OUTDIR/X/NAME.XLS,
an Excel 2007 workbook (the program opens it through the Excel provider, which tells the format from the content) with
one sheet named NAME: the first line gives the column names, the others the rows; cells that read as numbers are numbers.
Wilson.XLS: Wilson parameters L12, L21 of the pair ID1-ID2 measured at T (C) and P (mmHg): methanol-water from the
textbook pair a12 = 107.38, a21 = 469.55 cal/mol with V1 = 40.73, V2 = 18.07 cm3/mol (Smith, Van Ness, Abbott).
ChaoSead.XLS: solubility parameter (cal/cm3)^0.5, liquid molar volume at 25 C (cm3/mol) and acentric factor: the
Chao-Seader values of the light hydrocarbons and hydrogen, Hildebrand's of methanol and water."""
import csv, os, sys, zipfile
from xml.sax.saxutils import escape

def col(i):
    s = ""
    i += 1
    while i:
        i, r = divmod(i - 1, 26)
        s = chr(65 + r) + s
    return s

def cell(ref, v):
    try:
        float(v)
        return f'<c r="{ref}"><v>{v}</v></c>'
    except ValueError:
        return f'<c r="{ref}" t="inlineStr"><is><t>{escape(v)}</t></is></c>' if v != "" else ""

out = sys.argv[1]
for src in sys.argv[2:]:
    rel = src.replace("\\", "/")
    dst = os.path.join(out, rel[:-len(".csv")])
    sheet = os.path.basename(dst).rsplit(".", 1)[0]
    os.makedirs(os.path.dirname(dst), exist_ok=True)
    with open(rel, encoding="utf-8", newline="") as f:
        rows = list(csv.reader(f))
    data = "".join(f'<row r="{r + 1}">' + "".join(cell(col(c) + str(r + 1), v) for c, v in enumerate(row)) + "</row>"
                   for r, row in enumerate(rows))
    ns = 'xmlns="http://schemas.openxmlformats.org/spreadsheetml/2006/main"'
    rns = 'xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships"'
    pr = "http://schemas.openxmlformats.org/package/2006/relationships"
    od = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
    with zipfile.ZipFile(dst, "w", zipfile.ZIP_DEFLATED) as z:
        z.writestr("[Content_Types].xml", '<?xml version="1.0" encoding="UTF-8"?><Types xmlns="http://schemas.openxmlformats.org/package/2006/content-types">'
                   '<Default Extension="rels" ContentType="application/vnd.openxmlformats-package.relationships+xml"/><Default Extension="xml" ContentType="application/xml"/>'
                   '<Override PartName="/xl/workbook.xml" ContentType="application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml"/>'
                   '<Override PartName="/xl/worksheets/sheet1.xml" ContentType="application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml"/></Types>')
        z.writestr("_rels/.rels", f'<?xml version="1.0" encoding="UTF-8"?><Relationships xmlns="{pr}"><Relationship Id="rId1" Type="{od}/officeDocument" Target="xl/workbook.xml"/></Relationships>')
        z.writestr("xl/workbook.xml", f'<?xml version="1.0" encoding="UTF-8"?><workbook {ns} {rns}><sheets><sheet name="{escape(sheet)}" sheetId="1" r:id="rId1"/></sheets></workbook>')
        z.writestr("xl/_rels/workbook.xml.rels", f'<?xml version="1.0" encoding="UTF-8"?><Relationships xmlns="{pr}"><Relationship Id="rId1" Type="{od}/worksheet" Target="worksheets/sheet1.xml"/></Relationships>')
        z.writestr("xl/worksheets/sheet1.xml", f'<?xml version="1.0" encoding="UTF-8"?><worksheet {ns}><sheetData>{data}</sheetData></worksheet>')
