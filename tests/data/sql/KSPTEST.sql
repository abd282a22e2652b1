[selSales]
SELECT kbn, cd, name, amount
  FROM (VALUES ('A', '001', 'apple', 100), ('A', '002', 'orange', 250), ('B', '003', 'melon', 1200)) AS t (kbn, cd, name, amount)
 ORDER BY kbn, cd
