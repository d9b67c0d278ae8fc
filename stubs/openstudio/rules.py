# Stand-in for the option rules script (run by execute_python_script): rules.py <option id> <rules database> rewrites the option's measures: provided new, kept, and replacing (or added to) each option of its category listed before it, or replaced by each one listed after it.
import sqlite3
import sys
import uuid

option, db = sys.argv[1], sqlite3.connect(sys.argv[2])
category, order = db.execute("SELECT CategoryID, DisplayOrder FROM Option WHERE OptionGUID = ?", (option,)).fetchone()
none = db.execute("SELECT NoneOptionGUID FROM Category WHERE CategoryID = ?", (category,)).fetchone()[0]
action = lambda kind: db.execute("SELECT a.ActionID FROM Action a JOIN ActionType t ON t.ActionTypeID = a.ActionTypeID "
                                 "WHERE a.CategoryID = ? AND t.ActionTypeName = ?", (category, kind)).fetchone()
measures = [(None, option, action("Provide")), (option, option, action("Keep"))]
for other, other_order in db.execute("SELECT OptionGUID, DisplayOrder FROM Option WHERE CategoryID = ? AND OptionGUID <> ?", (category, option)).fetchall():
    before, after = (other, option) if other_order < order else (option, other)
    if after != none:
        measures.append((before, after, action("Add" if before == none else "Replace")))
db.execute("DELETE FROM Measure WHERE BeforeOptionGUID = ? OR AfterOptionGUID = ?", (option, option))
db.executemany("INSERT INTO Measure (MeasureGUID, CategoryID, BeforeOptionGUID, AfterOptionGUID, ActionID) VALUES (?, ?, ?, ?, ?)",
               [(str(uuid.uuid4()), category, b, a, act[0]) for b, a, act in measures if act])
db.commit()
