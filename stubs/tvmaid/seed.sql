-- Seed of the Tvmaid stand-in (stubs/StandIns/TvmaidServer.vb): tables reserve and auto_record.
-- reserve.fsid = nid << 32 | tsid << 16 | sid (stations of stubs/ch2/BonDriver_Sample.ch2);
-- start / end = DateTime.Ticks of local time, built from a day offset from today and a time;
-- status is a bit set: 1 = enabled (0 = disabled), 2 = follows the event; auto = auto_record.id or 0.
CREATE TABLE auto_record(id INTEGER PRIMARY KEY, name TEXT, query TEXT, status INTEGER);
CREATE TABLE reserve(id INTEGER PRIMARY KEY, fsid INTEGER, eid INTEGER, start INTEGER, end INTEGER, duration INTEGER, title TEXT, status INTEGER, auto INTEGER);

INSERT INTO auto_record VALUES (12, 'アニメ新番組', 'title like ''%アニメ%''', 1);

CREATE TEMP TABLE seed(id, nid, tsid, sid, eid, day, hm, minutes, title, status, auto);
INSERT INTO seed VALUES (1, 32736, 32736, 1024, 4101, 1, '19:00', 30, 'ニュース７', 1, 0);
INSERT INTO seed VALUES (2, 32738, 32738, 1040, 4102, 1, '22:00', 54, '深夜ドラマ「夜の街」第５話', 0, 0);
INSERT INTO seed VALUES (3, 6, 16401, 161, 4103, 2, '18:30', 30, 'アニメ　星の旅人　第１話', 3, 12);
INSERT INTO seed VALUES (4, 4, 16592, 141, 4104, 3, '20:00', 60, '世界の車窓から　特別編', 1, 0);

INSERT INTO reserve
  SELECT id, (nid << 32) | (tsid << 16) | sid, eid, t, t + minutes * 600000000, minutes * 60, title, status, auto
  FROM (SELECT *, strftime('%s', date('now', 'localtime', '+' || day || ' days') || ' ' || hm) * 10000000 + 621355968000000000 AS t FROM seed);
DROP TABLE seed;
