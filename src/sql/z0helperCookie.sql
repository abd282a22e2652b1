[ldbGetObject]
SELECT free_value FROM cookie WHERE termid = '&1' AND procid = '&2' AND keyname = '&3'

[ldbDelObject]
DELETE FROM cookie WHERE termid = '&1' AND procid = '&2' AND keyname = '&3'

[ldbInsObject]
INSERT INTO cookie (termid, procid, keyname, free_value) VALUES ('&1', '&2', '&3', '&4')
