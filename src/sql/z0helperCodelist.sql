/* Code lists. One record: &1 condition, &2 code (z0combine passes the code as &1 and &2).
   Lists: &1 condition, &2 sort columns. */

[ldbGetObject_syumoku]
SELECT cd, item_name FROM syumoku WHERE cd = '&2'

[ldbGetObjectsCount_syumoku]
SELECT count(*) AS cnt FROM syumoku WHERE &1

[ldbGetObjects_syumoku]
SELECT cd, item_name FROM syumoku WHERE &1 ORDER BY &2

[ldbGetObject_denkbn]
SELECT cd, slip_name FROM denkbn WHERE cd = '&2'

[ldbGetObjectsCount_denkbn]
SELECT count(*) AS cnt FROM denkbn WHERE &1

[ldbGetObjects_denkbn]
SELECT cd, slip_name FROM denkbn WHERE &1 ORDER BY &2

[ldbGetObject_haraikbn]
SELECT cd, payment_name FROM haraikbn WHERE cd = '&2'

[ldbGetObjectsCount_haraikbn]
SELECT count(*) AS cnt FROM haraikbn WHERE &1

[ldbGetObjects_haraikbn]
SELECT cd, payment_name FROM haraikbn WHERE &1 ORDER BY &2
